/*
 * The base of a state machine step keeps the device access, the argument groups and the owning
 * machine given at construction. It offers two helpers that send an asynchronous read or write
 * tagged with the machine's PluginId. Each helper's callback picks the success or failure hook
 * from the request status and routes it through Answered.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace HMI.Core.Components.Business.StateMachine
{
    /// <summary>
    /// A step of a state machine. Act reads or writes through the device access; the answer comes
    /// to the matching OnOnline... method, which sets the machine's status and next state.
    /// </summary>
    public abstract class State : IState
    {
        protected State(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine)
        {
            this.Arguments = arguments;
            this.DeviceAccess = deviceAccess;
            this.ParentStateMachine = parentStateMachine;
        }

        public IDeviceAccess DeviceAccess { get; private set; }

        public IArgumentGroups Arguments { get; private set; }

        public IStateMachine ParentStateMachine { get; private set; }

        public abstract void Act();

        public virtual bool IsSimilar(IState state)
        {
            // Two states are similar only when their runtime types are exactly the same;
            // StateMachine uses this to end a run once it comes back to a state like the initial
            // one.
            return state != null && state.GetType() == this.GetType();
        }

        /// <summary>
        /// Reads the arguments from the device; on success the values read (matched by
        /// CommunicationId) are in the arguments before OnOnlineReadSucceeded runs. A maxAge of -1
        /// leaves the age to the runtime.
        /// </summary>
        protected void ReadOnline(IArgument[] arguments, int maxAge = -1)
        {
            this.DeviceAccess.OnlineAccess.DeviceCommunication.ReadAsync(arguments, (results, status) =>
            {
                if (status == RequestStatus.Success)
                {
                    // A null result list counts as empty; a result that is not valid or has no
                    // matching argument is skipped, and that argument keeps its earlier value.
                    foreach (ArgumentResult result in results ?? Enumerable.Empty<ArgumentResult>())
                    {
                        // If two arguments share a CommunicationId, only the first one receives
                        // the value.
                        IArgument argument = arguments.FirstOrDefault(arg => arg.CommunicationId == result.CommunicationId);
                        if (argument != null && result.IsValid)
                        {
                            argument.Value = result.Data.Value?.ToString();
                            if (result.Data.Unit != null)
                            {
                                argument.Unit = result.Data.Unit.ToString();
                            }
                        }
                    }
                }

                // The status alone picks the hook, so a Success whose results were all invalid
                // still calls OnOnlineReadSucceeded.
                this.Answered(status == RequestStatus.Success ? (Action)this.OnOnlineReadSucceeded : this.OnOnlineReadFailed);
            }, maxAge, this.ParentStateMachine.PluginId);
        }

        protected void WriteOnline(IArgument[] arguments)
        {
            this.DeviceAccess.OnlineAccess.DeviceCommunication.WriteAsync(arguments, (results, status) =>
                this.Answered(status == RequestStatus.Success ? (Action)this.OnOnlineWriteSucceeded : this.OnOnlineWriteFailed),
                this.ParentStateMachine.PluginId);
        }

        protected virtual void OnOnlineReadSucceeded()
        {
        }

        protected virtual void OnOnlineReadFailed()
        {
        }

        protected virtual void OnOnlineWriteSucceeded()
        {
        }

        protected virtual void OnOnlineWriteFailed()
        {
        }

        private void Answered(Action answerHandler)
        {
            // Inside a StateMachine the machine decides whether the hook runs now, later in its
            // loop, or not at all once it was stopped or moved on; with any other IStateMachine
            // the hook runs at once on the thread that delivered the answer.
            if (this.ParentStateMachine is StateMachine machine)
            {
                machine.OnDeviceAnswered(this, answerHandler);
            }
            else
            {
                answerHandler();
            }
        }
    }
}
