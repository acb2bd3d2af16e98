using Utils.Communication;

namespace ConversionTable.Business
{
    /// <summary>
    /// Reads and writes a device's conversion table.
    /// </summary>
    public interface IConversionTableBusiness : IDeviceService
    {
    }
}
