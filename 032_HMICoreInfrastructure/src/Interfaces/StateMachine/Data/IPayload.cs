namespace HMI.Core.Infrastructure.Interfaces.StateMachine.Data
{
    /// <summary>
    /// Marks the data a state machine carries through its states and hands to its data processors.
    /// </summary>
    public interface IPayload
    {
    }
}
