/*
 * Runs one device operation as a state machine and reports its outcome. Execute raises
 * ExecutionStarted, asks the derived command for its first sub-state and payload, wraps the
 * sub-state in a StartState, initializes the shared stateMachine, attaches the command as its data
 * processor and runs it. NotifyFailure and NotifySuccess raise ExecutionEnded and then hand off to
 * the derived OnExecutionFailed or OnExecutionSucceeded hook.
 */
using ConversionPlugin.Contract.HART;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using HMI.Core.Components.Business.StateMachine;

namespace ConversionPlugin.Business.HART.Commands
{
    public delegate void ExecutionStartedDelegate();
    public delegate void ExecutionEndedDelegate();

    /// <summary>
    /// This class implements a device command.
    /// </summary>
    abstract class BaseCommand : ICommand, IDataProcessor
    {
        protected IHartHmiContract contract;
        protected IDeviceAccess deviceAccess;
        protected IArgumentGroups arguments;

        public event ExecutionStartedDelegate ExecutionStarted;
        public event ExecutionEndedDelegate ExecutionEnded;

        protected StateMachine stateMachine = new StateMachine();

        public BaseCommand(IHartHmiContract contract, IDeviceAccess deviceAccess)
        {
            this.contract = contract;
            this.deviceAccess = deviceAccess;
            // States built by GetStartState receive this instance, while Execute gives the
            // StartState its own separate Arguments built from the same contract.
            this.arguments = new Arguments(this.contract);
        }

        public void Execute()
        {
            if (this.ExecutionStarted != null)
                this.ExecutionStarted();

            // Get start state from derived classes here.
            IState startSubState = this.GetStartState();
            StartState startState = new StartState(new Arguments(this.contract), this.deviceAccess, this.stateMachine, startSubState);

            // Initialize must come before Run so the machine holds both the start state and the
            // payload that the states read back through ParentStateMachine.Payload.
            this.stateMachine.Initialize(startState, this.GetPayload());
            this.stateMachine.Attach(this);
            this.stateMachine.Run();
        }

        public IStateMachine StateMachine { get { return this.stateMachine; } }

        public bool NotifyFailure()
        {
            if (this.ExecutionEnded != null)
                this.ExecutionEnded();

            this.OnExecutionFailed();
            // Both notifications return true unconditionally, and ExecutionEnded fires before the
            // derived hook, so listeners see the end before the completion callback runs.
            return true;
        }

        public bool NotifySuccess(IPayload payload)
        {
            if (this.ExecutionEnded != null)
                this.ExecutionEnded();

            this.OnExecutionSucceeded(payload);
            return true;
        }

        // Derived classes must implement these methods.
        public abstract IPayload GetPayload();

        public abstract IState GetStartState();

        protected abstract void OnExecutionFailed();

        protected abstract void OnExecutionSucceeded(IPayload payload);
    }
}
