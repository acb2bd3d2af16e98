using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace HMI.Core.Infrastructure.Interfaces.StateMachine
{
    /// <summary>
    /// Represents a state
    /// </summary>
    public interface IState
    {
        /// <summary>
        /// Gets the device access instance
        /// </summary>
        IDeviceAccess DeviceAccess { get; }

        /// <summary>
        /// Gets argument container
        /// </summary>
        IArgumentGroups Arguments { get; }

        /// <summary>
        /// Gets state machine parent.
        /// </summary>
        IStateMachine ParentStateMachine { get; }

        /// <summary>
        /// Do the acts (Actions) of the state
        /// </summary>
        void Act();

        /// <summary>
        /// Checks whether the supplied state is of the same type as this.
        /// </summary>
        /// <param name="state">The state to compare.</param>
        /// <returns>True if they are similar else false.</returns>
        bool IsSimilar(IState state);
    }
}
