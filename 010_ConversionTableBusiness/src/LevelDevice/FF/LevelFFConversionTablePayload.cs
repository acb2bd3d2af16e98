using BlockData.DataModel.ConversionTable.FF;
using BlockData.Contract.ConversionTable.FF;
using Utils.Communication;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace ConversionTable.Business.LevelDevice.FF
{
    /// <summary>
    /// Level conversion table payload
    /// </summary>
    public class LevelFFConversionTablePayload : IPayloadUtils, IPayload
    {
        #region Members
        /// <summary>
        /// Data block
        /// </summary>
        private FFConversionTableBlock dataBlock;
        #endregion

        #region Properties
        /// <summary>
        /// Parses the specified o.
        /// </summary>
        /// <param name="o">The object.</param>
        /// <returns></returns>
        public static LevelFFConversionTablePayload TryParse(IPayload o)
        {
            // Returns null rather than throwing when the payload is of another type, so callers
            // that read members directly assume an FF payload.
            LevelFFConversionTablePayload payload = o as LevelFFConversionTablePayload;

            return payload;
        }

        /// <summary>
        /// Current operation
        /// </summary>
        public ConversionTableOperation CurrentOperation
        {
            get;
            set;
        }

        /// <summary>
        /// Data block
        /// </summary>
        public IDataBlock DataBlock
        {
            get { return dataBlock; }
            set
            {
                // Any block that is not an FFConversionTableBlock is stored as null.
                dataBlock = value as FFConversionTableBlock;
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Update data method
        /// </summary>
        /// <param name="readArguments">Read arguments</param>
        public void UpdateData(IServiceArguments readArguments)
        {
            IFFConversionTableArguments argument = readArguments as IFFConversionTableArguments;
            // Fills the stored block from the argument values; a block set to null or to another
            // type leaves nothing to fill.
            dataBlock.FromContract(argument);
        }

        #endregion
    }
}
