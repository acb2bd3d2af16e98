/*
 * A level conversion function that reads its command value as a typed conversion kind.
 */
namespace Conversion.Contract.LevelDevice.FF
{
    public class LevelFFConversionFunction : LevelConversionFunction
    {
        #region Properties

        /// <summary>
        /// Value "22" gives Volume; non-numeric text makes int.Parse throw, and unlisted numbers
        /// still cast.
        /// </summary>
        public LevelFFConversionType ConversionType => (LevelFFConversionType) int.Parse(ConversionInfo.Value);

        #endregion
    }
}
