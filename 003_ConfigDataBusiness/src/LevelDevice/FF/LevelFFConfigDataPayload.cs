/*
 * Carries one config data operation and its data block, and fills that block from the FF config
 * arguments. ReadData creates one with a new block and calls UpdateData before reporting the
 * block.
 */
using BlockData.Contract.ConfigData.FF;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using Utils.Communication;
using BlockData.DataModel.ConfigData;

namespace ConfigData.Business.LevelDevice.FF
{
    public class LevelFFConfigDataPayload : IPayloadUtils, IPayload
    {
        public static LevelFFConfigDataPayload TryParse(IPayload o)
        {            
            return o as LevelFFConfigDataPayload; // May return null if unsuccessful;
        }

        /// <summary>
        /// ReadData sets this to Read.
        /// </summary>
        public ConfigDataOperation CurrentOperation { get; set; }

        public IDataBlock DataBlock { get; set; } //Generische DataBlockType

        /// <summary>
        /// DataBlock must be set before this call. Arguments that are not IFFConfigDataArguments
        /// reach FromContract as null.
        /// </summary>
        public void UpdateData(IServiceArguments readArguments)
        {
            DataBlock.FromContract(readArguments as IFFConfigDataArguments);
        }
    }
}
