/*
 * Base for the wrappers that carry read, write and error notifications. It declares the request
 * operations and exposes three events, and subclasses raise these only through its protected Fire
 * methods. Each Fire method takes the current subscriber list and runs every handler in its own
 * SafeCall.Execute call, labelled with the method name.
 */
using System;
using HMI.Runtime.Utils;
using MIDETRA.DTM.PrivateFunctions;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    /// <summary>
    /// Deriving from MarshalByRefObject lets instances be used by reference across application
    /// domain boundaries.
    /// </summary>
    public abstract class DtmCommunicationWrapperBase : MarshalByRefObject, IDtmCommunicationWrapper
    {
        public abstract bool ReadItems(string[] communicationItems);
        public abstract bool WriteItems(string[] communicationItems, string[] values);
        public abstract void AbortAll();
        public abstract void DetachCommunication();
        public event EventHandler<DtmArgumentResultEventArgs> ReadCompleted;
        public event EventHandler<DtmArgumentResultEventArgs> WriteOperationCompleted;
        public event EventHandler<EventArgs> OperationError;

        /// <summary>
        /// Invokes each delegate of the invocation list separately rather than invoking the
        /// multicast delegate in one call, so every subscriber gets its own guarded call.
        /// </summary>
        protected void FireReadCompletedEvent(DtmArgumentResultEventArgs args)
        {
            if (ReadCompleted != null)
            {
                foreach (var @delegate in ReadCompleted.GetInvocationList())
                {
                    var handler = (EventHandler<DtmArgumentResultEventArgs>) @delegate;
                    SafeCall.Execute(() => handler(this, args), "FireReadCompletedEvent", "Failed to fire!");
                }
            }
        }

        protected void FireWriteOperationCompletedEvent(DtmArgumentResultEventArgs args)
        {
            if (WriteOperationCompleted != null)
            {
                foreach (var @delegate in WriteOperationCompleted.GetInvocationList())
                {
                    var handler = (EventHandler<DtmArgumentResultEventArgs>) @delegate;
                    SafeCall.Execute(() => handler(this, args), "FireWriteOperationCompletedEvent", "Failed to fire!");
                }
            }
        }

        protected void FireOperationErrorEvent()
        {
            if (OperationError != null)
            {
                foreach (var @delegate in OperationError.GetInvocationList())
                {
                    var handler = (EventHandler<EventArgs>)@delegate;
                    SafeCall.Execute(() => handler(this, EventArgs.Empty), "FireOperationErrorEvent", "Failed to fire!");
                }
            }
        }

        /// <summary>
        /// Returning null gives the remoted object an unlimited lifetime lease, so it is not
        /// released while remote callers still hold it.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        /// <summary>
        /// Empty by default. Only a wrapper that can take a communication object after construction
        /// overrides it.
        /// </summary>
        public virtual void TryLateInitilize(ICommunication communication)
        {
        }
    }
}
