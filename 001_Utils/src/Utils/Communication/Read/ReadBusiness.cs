/*
 * Runs one read through a state machine and reports the outcome through two delegates. Read starts
 * the machine at StartReadState, which marks it Active and hands over to ReadState. ReadState
 * reads the readable arguments online, or sets the status to Offline when the device is not
 * connected. This object is attached as the machine's processor. NotifyFailure calls the failure
 * delegate. NotifySuccess turns an Offline status into the failure delegate and a Success status
 * into the success delegate with the payload's data block.
 */
using HMI.Core;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace Utils.Communication.Read
{
    public delegate void DataReadSuccessfullDelegate (IDataBlock dataBlock);
    public delegate void DataReadFailedDelegate ();
    public class ReadBusiness : IDataProcessor
    {
        public IStateMachine StateMachine { get; private set; }
        public IDeviceAccess DeviceAccess { get; private set; }
        public DataReadSuccessfullDelegate DataReadSuccessfull { get; private set; }
        public DataReadFailedDelegate DataReadFailed { get; private set; }
        public ReadBusiness (IDeviceAccess deviceAccess, DataReadSuccessfullDelegate readSuccessfull, DataReadFailedDelegate readFailed)
        {
            DeviceAccess = deviceAccess;
            // One machine serves the whole instance and is re-initialized by each Read.
            StateMachine = new StateMachine ();
            DataReadSuccessfull = readSuccessfull;
            DataReadFailed = readFailed;
            // This dereferences deviceAccess, so a null one throws here.
            Logger.Info ("ReadBusiness DeviceAccess online: " + DeviceAccess.OnlineAccess.ConnectionState.Online);
        }
        public void Read (IServiceArguments arguments, IPayloadUtils payloadUtils)
        {
            // The start state and payload are set before attaching and running, so every run
            // begins at StartReadState with this payload.
            StateMachine.Initialize (new StartReadState (arguments, DeviceAccess, StateMachine), payloadUtils);
            StateMachine.Attach (this);
            StateMachine.Run ();
        }
        public void Stop ()
        {
            StateMachine.Stop ();
        }
        public bool NotifyFailure ()
        {
            DataReadFailed?.Invoke ();
            return true;
        }
        /// <summary>
        /// Only Offline and Success notify; any other status is acknowledged silently (a failure
        /// comes to NotifyFailure).
        /// </summary>
        public bool NotifySuccess (IPayload payload)
        {
            // The Success branch dereferences this cast, so the payload must implement
            // IPayloadUtils.
            var payloadUtile = payload as IPayloadUtils;
            if (StateMachine.Status == StateMachineStatus.Offline)
            {
                DataReadFailed?.Invoke ();
            }
            else if (StateMachine.Status == StateMachineStatus.Success)
            {
                DataReadSuccessfull?.Invoke (payloadUtile.DataBlock);
            }
            return true;
        }
    }
}
