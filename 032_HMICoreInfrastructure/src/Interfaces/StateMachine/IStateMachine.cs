using HMI.Core.Infrastructure.Interfaces.StateMachine.Clock;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using System.Collections.Generic;
using System.ComponentModel;

namespace HMI.Core.Infrastructure.Interfaces.StateMachine
{
    /// <summary>
    /// Represnts a state machine
    /// </summary>
    public interface IStateMachine
    {
        /// <summary>
        /// Gets plugin name
        /// </summary>
        string PluginId { get; }

        /// <summary>
        /// State progress changed event
        /// </summary>
        event ProgressChangedEventHandler ProgressChanged;

        /// <summary>
        /// Gets whether the machine has stopped.
        /// </summary>
        bool IsStopped { get; }

        /// <summary>
        /// Gets and sets current state
        /// </summary>
        IState CurrentState { get; set; }

        /// <summary>
        /// Gets state machine clock
        /// </summary>
        IClock Clock { get; }

        /// <summary>
        /// Gets and sets state machine status
        /// </summary>
        StateMachineStatus Status { get; set; }

        /// <summary>
        /// Gets and sets the State machine payload
        /// </summary>
        IPayload Payload { get; set; }

        /// <summary>
        /// Gets state machine attached components
        /// </summary>
        IEnumerable<IDataProcessor> AttachedComponents { get; }

        /// <summary>
        /// Initialize state machine before starting the machine cycle
        /// </summary>
        /// <param name="initialState">Initial state to kick off the process</param>
        /// <param name="payload">Input data for initial state</param>
        /// <param name="clock">Optional Clock</param>
        /// <param name="pluginId">Plugin Id.</param>
        void Initialize(IState initialState, IPayload payload, IClock clock = null, string pluginId = null);

        /// <summary>
        /// Attaches data processor to computation engine
        /// Publishes computation result
        /// </summary>
        /// <param name="component">Component to attach</param>
        void Attach(IDataProcessor component);

        /// <summary>
        /// Detaches component from computation engine.
        /// Computations will be passed to other attached component.
        /// </summary>
        /// <param name="component">Component to detach</param>
        void Detach(IDataProcessor component);

        /// <summary>
        /// Update attachments.
        /// </summary>
        void UpdateAttachments();

        /// <summary>
        /// Execute in machine state
        /// </summary>
        void Run();

        /// <summary>
        /// Restart State Machine
        /// </summary>
        void Restart();

        /// <summary>
        /// Halts state machine
        /// </summary>
        void Stop();

        /// <summary>
        /// Calls the associated progress changed event.
        /// </summary>
        /// <param name="percent">Progress percentage.</param>
        void OnProgressChanged(int percent);
    }
}
