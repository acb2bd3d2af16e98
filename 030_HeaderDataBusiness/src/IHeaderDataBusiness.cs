using Utils.Communication;

namespace HeaderData.Business
{
    /// <summary>
    /// Reads a device's header data block.
    /// </summary>
    public interface IHeaderDataBusiness : IDeviceService
    {
    }
}
