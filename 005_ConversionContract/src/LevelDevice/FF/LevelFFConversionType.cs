/*
 * Named conversion kinds; their fixed numbers are what command values parse to.
 */
namespace Conversion.Contract.LevelDevice.FF
{
    public enum LevelFFConversionType
    {
        None = 0,
        Liniarization = 21,
        Volume = 22,
        Mass = 23,
        VolumeFlow = 27
    }
}
