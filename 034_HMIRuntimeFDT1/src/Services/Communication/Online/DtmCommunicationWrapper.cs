/*
 * Adapts an ICommunication object to the wrapper base. Read and write requests for groups of item
 * identifiers go out through its async group calls. Its read, write and error callbacks become
 * ArgumentResult events, which are raised through the base class. The communication object may be
 * given at construction or later through TryLateInitilize, and once one is held a later one is
 * ignored. DetachCommunication removes the three handlers but keeps the reference.
 */
using HMI.Core;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using MIDETRA.DTM.PrivateFunctions;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    public class DtmCommunicationWrapper : DtmCommunicationWrapperBase
    {
        private ICommunication _communication;
        /// <summary>
        /// A null communication is allowed. In that case no handlers are attached, and ReadItems
        /// and WriteItems return false until TryLateInitilize supplies an object.
        /// </summary>
        public DtmCommunicationWrapper(ICommunication communication)
        {
            _communication = communication;
            if (_communication != null)
            {
                _communication.ReadAsyncEvent += ReadAsyncEventHandler;
                _communication.WriteAsyncEvent += WriteAsyncEventHandler;
                _communication.ErrorAsyncEvent += ErrorAsyncEventHandler;
            }
        }

        /// <summary>
        /// Does nothing if a communication object is already held or if the argument is null.
        /// Otherwise it stores the object and attaches the same three handlers as the constructor.
        /// </summary>
        public override void TryLateInitilize(ICommunication communication)
        {
            if (_communication != null) return;
            if (communication == null)  return;
            _communication = communication;
            if (_communication != null)
            {
                _communication.ReadAsyncEvent += ReadAsyncEventHandler;
                _communication.WriteAsyncEvent += WriteAsyncEventHandler;
                _communication.ErrorAsyncEvent += ErrorAsyncEventHandler;
            }
        }

        public override void DetachCommunication()
        {
            if (_communication == null)
                return;

            _communication.ReadAsyncEvent -= ReadAsyncEventHandler;
            _communication.WriteAsyncEvent -= WriteAsyncEventHandler;
            _communication.ErrorAsyncEvent -= ErrorAsyncEventHandler;
        }

        /// <summary>
        /// Returns false without sending anything when no communication object is held. A true
        /// result only means the request was handed over. Each read callback later becomes one
        /// ReadCompleted event that carries one item's result.
        /// </summary>
        public override bool ReadItems(string[] communicationItems)
        {
            var communicationavailable = _communication != null;
            if (communicationavailable)
                _communication.readAsyncGroup(communicationItems);
            return communicationavailable;
        }

        /// <summary>
        /// Follows the same contract as ReadItems. Identifiers and values are passed on unchanged
        /// as parallel arrays.
        /// </summary>
        public override bool WriteItems(string[] communicationItems, string[] values)
        {
            var communicationavailable = _communication != null;
            if (communicationavailable)
                _communication.writeAsyncGroup(communicationItems, values);
            return communicationavailable;
        }

        public override void AbortAll()
        {
            if (_communication != null)
                _communication.abortAllAsync();
        }

        /// <summary>
        /// Success is true only when the response class is rcClassOk. The value is wrapped in a
        /// DataValue even on failure, and the response text is kept with the result.
        /// </summary>
        private void ReadAsyncEventHandler(IReadItemEventArgs aArgs)
        {
            FireReadCompletedEvent(new DtmArgumentResultEventArgs(
                new ArgumentResult(aArgs.Item,
                    new DataValue(aArgs.Value),
                    aArgs.ResponseCodeClass == TResponseCodeClass.rcClassOk, 
                    aArgs.ResponseCodeText)));
        }

        /// <summary>
        /// A write result carries no data value, only the item, the success flag and the response
        /// text.
        /// </summary>
        private void WriteAsyncEventHandler(ICommunicationItemEventArgs aArgs)
        {
           FireWriteOperationCompletedEvent(new DtmArgumentResultEventArgs(
                new ArgumentResult(aArgs.Item, null, 
                    aArgs.ResponseCodeClass == TResponseCodeClass.rcClassOk, 
                    aArgs.ResponseCodeText)));
        }
        /// <summary>
        /// Any error aborts all outstanding requests before it is logged and OperationError is
        /// raised. A DtmDeviceTransaction listening for that event then fails as a whole rather
        /// than item by item.
        /// </summary>
        private void ErrorAsyncEventHandler(ICommunicationItemEventArgs aArgs)
        {
            _communication.abortAllAsync();
            Logger.Error("DtmCommunicationWrapper->ErrorAsyncEventHandler: " + aArgs.ResponseCodeText + " ID:" + aArgs.Item);
            FireOperationErrorEvent();
        }
    }
}
