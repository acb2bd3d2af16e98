/*
 * Reads and writes a level device's Foundation Fieldbus conversion table and reports results
 * through two events. Reads go straight to a ReadBusiness built in the constructor, whose success
 * and failure callbacks raise DeviceServiceReadDone. Writes run through a state machine that
 * starts in StartWriteConversionTableStateFF, writes the table type command and then the sensor
 * pairs; the outcome comes back through NotifySuccess or NotifyFailure, which raise
 * DeviceServiceWriteDone. Each operation carries a LevelFFConversionTablePayload whose
 * CurrentOperation lets the notifications tell writes from reads.
 */
using BlockData.Contract.ConversionTable.FF;
using BlockData.DataModel.ConversionTable.FF;
using Conversion.Business.LevelDevice.FF;
using Conversion.Contract.LevelDevice.FF;
using ConversionTable.Business.LevelDevice.FF.Write;
using HMI.Core;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using Utils.Communication;
using Utils.Communication.Read;

namespace ConversionTable.Business.LevelDevice.FF
{
    /// <summary>
    /// Level FF conversion table business
    /// </summary>
    public class LevelFFConversionTableBusiness : IConversionTableBusiness, IDeviceService, IDataProcessor
    {
        #region Members
        /// <summary>
        /// Read business
        /// </summary>
        protected ReadBusiness readBusiness;

        /// <summary>
        /// The device access.
        /// </summary>
        protected IDeviceAccess deviceAccess = null;
        #endregion

        #region Properties
        /// <summary>
        /// State machine
        /// </summary>
        public IStateMachine StateMachine
        {
            get;
            private set;
        }

        /// <summary>
        /// Arguments
        /// </summary>
        public IServiceArguments Arguments { get; private set; }

        #endregion

        #region Events
        /// <summary>
        /// Device service read done event
        /// </summary>
        public event DeviceServiceReadDoneHandler DeviceServiceReadDone;

        /// <summary>
        /// Device service write done event
        /// </summary>
        public event DeviceServiceWriteDoneHandler DeviceServiceWriteDone;
        #endregion

        #region Constructor
        /// <summary>
        /// Construtor
        /// </summary>
        /// <param name="arguments">Arguments</param>
        public LevelFFConversionTableBusiness(IFFConversionTableArguments arguments, IDeviceAccess deviceAccess)
        {
            this.Arguments = arguments;
            this.deviceAccess = deviceAccess;
            // One state machine per instance is reused by every WriteData call and by Stop.
            this.StateMachine = new StateMachine();

            // The two private callbacks passed here are the only path by which read results reach
            // DeviceServiceReadDone.
            this.readBusiness = new ReadBusiness(deviceAccess, ReadConversionSuccessfull, ReadConversionFailed);
        }
        #endregion

        #region Methods
        /// <summary>
        /// 读函数
        /// </summary>
        public void ReadData()
        {
            Logger.Info("LevelFFConversionTableBusiness -> ReadData");

            // A fresh, empty FFConversionTableBlock is handed in on each read; the payload's
            // UpdateData fills such a block from the FF arguments through FromContract.
            LevelFFConversionTablePayload payload = new LevelFFConversionTablePayload
            {
                CurrentOperation = ConversionTableOperation.Read,
                DataBlock = new FFConversionTableBlock()
            };

            readBusiness.Read(Arguments, payload);
        }

        /// <summary>
        /// 写函数
        /// </summary>
        /// <param name="dataBlock">The data block.</param>
        public void WriteData(IDataBlock dataBlock)
        {
            Logger.Info("LevelFFConversionTableBusiness -> WriteConversionTable");

            // A block of any type other than FFConversionTableBlock becomes null here, and again
            // in the payload's DataBlock setter, which also casts.
            LevelFFConversionTablePayload payload = new LevelFFConversionTablePayload()
            {
                CurrentOperation = ConversionTableOperation.Write,
                DataBlock = dataBlock as FFConversionTableBlock
            };

            // Each write restarts the machine at the start state with a new payload; Initialize
            // and Attach both come before Run, so this instance is registered with the machine
            // before the states begin.
            this.StateMachine.Initialize(new StartWriteConversionTableStateFF(Arguments, deviceAccess, this.StateMachine), payload);
            this.StateMachine.Attach(this);
            this.StateMachine.Run();
        }

        /// <summary>
        /// Succeed notifies method
        /// </summary>
        /// <param name="payload">Payload</param>
        /// <returns></returns>
        public bool NotifySuccess(IPayload payload)
        {
            var operation = LevelFFConversionTablePayload.TryParse(payload).CurrentOperation;

            // Only writes report here; reads are reported by the ReadBusiness callbacks, so a Read
            // payload raises nothing.
            if (operation == ConversionTableOperation.Write)
            {
                DeviceServiceWriteDone?.Invoke(true, this);
            }

            return true;
        }

        /// <summary>
        /// Failed notifies method
        /// </summary>
        /// <returns></returns>
        public bool NotifyFailure()
        {
            // Failure is reported without a payload argument, so the operation is taken from the
            // state machine's current payload; with none set, no event is raised.
            if (this.StateMachine.Payload != null)
            {
                var operation = LevelFFConversionTablePayload.TryParse(StateMachine.Payload).CurrentOperation;

                if (operation == ConversionTableOperation.Write)
                {
                    DeviceServiceWriteDone?.Invoke(false, this);
                }
            }

            // Returns true whether or not an event was raised.
            return true;
        }

        private void ReadConversionFailed()
        {
            DeviceServiceReadDone?.Invoke(null, false, this);
        }

        private void ReadConversionSuccessfull(IDataBlock data)
        {
            // A block of another type arrives as null while the success flag is still true.
            DeviceServiceReadDone?.Invoke(data as FFConversionTableBlock, true, this);
        }

        /// <summary>
        /// Stops this instance.
        /// </summary>
        public void Stop()
        {
            // Stops only the write state machine; a read already handed to ReadBusiness is not
            // touched here.
            this.StateMachine.Stop();
        }
        #endregion
    }
}
