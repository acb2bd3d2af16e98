/*
 * Carries the header data block and the current operation through a read, and fills the block from
 * the service arguments on UpdateData.
 */
using BlockData.Contract.HeaderData;
using BlockData.Contract.HeaderData.FF;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using Utils.Communication;

namespace HeaderData.Business.FF
{
    public class HeaderDataPayloadFF : IPayloadUtils, IPayload
    {
        private IHeaderDataBlock dataBlock;

        public HeaderDataOperation CurrentOperation { get; set; }

        public IDataBlock DataBlock
        {
            get => dataBlock;

            // Only an FFHeaderDataBlock is kept; a block of any other type is stored as null.
            set => dataBlock = value as FFHeaderDataBlock;
        }

        public static HeaderDataPayloadFF TryParse(IPayload o)
        {
            // Returns null when the payload is not a HeaderDataPayloadFF.
            return o as HeaderDataPayloadFF;
        }

        public void UpdateData (IServiceArguments readArguments)
        {
            // Arguments that do not implement IFFHeaderDataArguments reach FromContract as null.
            this.dataBlock.FromContract(readArguments as IFFHeaderDataArguments);
        }
    }
}
