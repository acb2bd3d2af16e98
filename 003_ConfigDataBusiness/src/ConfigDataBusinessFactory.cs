/*
 * Picks the config data business for a contract's bus type. Foundation Fieldbus gets a
 * LevelFFConfigDataBusiness, and every other bus type gets null, which callers must handle.
 */
using ConfigData.Business.LevelDevice.FF;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace ConfigData.Business
{
    public static class ConfigDataBusinessFactory
    {
        public static IConfigDataBusiness CreateBusiness(IDeviceAccess deviceAccess, IHmiContract hmiContract, bool onlineMode = false)
        {
            if (hmiContract.BusType == BusType.FoundationFieldbus)
            {
                // If the contract does not implement IFFConfigDataArguments, the as cast yields
                // null and the business is built with null Arguments.
                return new LevelFFConfigDataBusiness(
                    hmiContract as BlockData.Contract.ConfigData.FF.IFFConfigDataArguments,
                    deviceAccess,
                    onlineMode
                );
            }
            return null;
        }
    }
}
