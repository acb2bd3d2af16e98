/*
 * Exposes Foundation Fieldbus header data as a read-only device service. ReadData hands a fresh
 * payload to a ReadBusiness, which reports back through two callbacks. Both callbacks raise
 * DeviceServiceReadDone with this instance as sender. Stop is forwarded to the same ReadBusiness.
 */
using BlockData.Contract.HeaderData;
using BlockData.Contract.HeaderData.FF;
using HMI.Core;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using Utils.Communication;
using IServiceArguments = Utils.Communication.IServiceArguments;

namespace HeaderData.Business.FF
{
    public class FFHeaderDataBusiness : IHeaderDataBusiness, IDeviceService
    {
        private readonly Utils.Communication.Read.ReadBusiness readBusiness;

        public FFHeaderDataBusiness(IFFHeaderDataArguments arguments, IDeviceAccess deviceAccess)
        {
            this.Arguments = arguments;

            // The read helper gets the device access and both callbacks here, so every read
            // outcome ends in ReadSuccessfull or ReadFailed.
            this.readBusiness = new Utils.Communication.Read.ReadBusiness(
                deviceAccess,
                this.ReadSuccessfull,
                this.ReadFailed);
        }
        public IServiceArguments Arguments { get; private set; }

        public event DeviceServiceReadDoneHandler DeviceServiceReadDone;

        public event DeviceServiceWriteDoneHandler DeviceServiceWriteDone;

        private void ReadFailed()
        {
            // A failure reports no block and success false.
            this.DeviceServiceReadDone?.Invoke(null, false, this);
        }

        private void ReadSuccessfull(IDataBlock data)
        {
            // Because of the as-cast, a block that is not an IHeaderDataBlock arrives as null
            // while success is still true.
            DeviceServiceReadDone?.Invoke(data as IHeaderDataBlock, true, this);
        }

        public void ReadData()
        {
            Logger.Info("FFHeaderDataBusiness -> ReadDataHeader");

            // Each read starts from an empty FFHeaderDataBlock marked with the Read operation.
            var payload = new HeaderDataPayloadFF
            {
                CurrentOperation = HeaderDataOperation.Read,
                DataBlock = new FFHeaderDataBlock()
            };

            this.readBusiness.Read(this.Arguments, payload);
        }

        public void WriteData(IDataBlock dataBlock)
        {
            // Writing header data is not supported, so any write attempt throws.
            throw new System.NotSupportedException();
        }

        public void Stop()
        {
            this.readBusiness.Stop();
        }
    }
}
