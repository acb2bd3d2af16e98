using Utils.Communication;

namespace ConfigData.Business
{
    /// <summary>
    /// Reads and writes a device's configuration data block.
    /// </summary>
    public interface IConfigDataBusiness : IDeviceService
    {
    }
}
