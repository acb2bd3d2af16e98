using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents a Process dataModel arguments
    /// </summary>
    public interface IDataProcessor
    {
        /// <summary>
        /// Notifies success for processing
        /// </summary>
        /// <param name="payload">Payload data</param>
        /// <returns>True or False</returns>
        bool NotifySuccess(IPayload payload);

        /// <summary>
        /// Notifies failure on processing
        /// </summary>
        /// <returns>True of False</returns>
        bool NotifyFailure();

        /// <summary>
        /// Gets the assigned state machine
        /// </summary>
        IStateMachine StateMachine { get; }
    }
}
