namespace HMI.Core.Infrastructure
{
    /// <summary>
    /// An argument that carries only an id, a device link and a value.
    /// </summary>
    public class ValueArgument : ArgumentBase
    {
        public ValueArgument(string id, string communicationId, string value)
            : base(communicationId, value)
        {
            this.Id = id;
        }
    }
}
