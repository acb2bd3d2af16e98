namespace HMI.Core.Infrastructure.Interfaces.Components.Services.Endpoints
{
    /// <summary>
    /// Object exposed by the service.
    /// </summary>
    public interface IServiceEndpoint
    {
        /// <summary>
        /// Closes endpoint
        /// </summary>
        void Close();
    }
}
