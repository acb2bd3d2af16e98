/*
 * Builds the conversion table business for a device contract. Only Foundation Fieldbus contracts
 * get an implementation, which receives the contract cast to its FF arguments interface; any other
 * bus type yields null, so callers must check the result.
 */
using ConversionTable.Business.LevelDevice.FF;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace ConversionTable.Business
{
    /// <summary>
    /// Factory
    /// </summary>
    public static class ConversionTableBusinessFactory
    {
        /// <summary>
        /// Creates the business.
        /// </summary>
        /// <param name="deviceAccess">The device access.</param>
        /// <param name="hmiContract">The HMI contract.</param>
        /// <returns></returns>
        public static IConversionTableBusiness CreateBusiness(IDeviceAccess deviceAccess, IHmiContract hmiContract)
        {
            if (hmiContract.BusType == HMI.Core.Infrastructure.Enumerations.BusType.FoundationFieldbus)
            {
                return new LevelFFConversionTableBusiness(hmiContract as BlockData.Contract.ConversionTable.FF.IFFConversionTableArguments, deviceAccess);
            }

            // Reached for every bus type other than Foundation Fieldbus.
            return null;
        }
    }
}
