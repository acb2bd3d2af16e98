/*
 * Picks the header data business for the contract's bus type. Only Foundation Fieldbus is handled,
 * so callers must expect null for any other bus.
 */
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using BlockData.Contract.HeaderData.FF;
using HeaderData.Business.FF;

namespace HeaderData.Business
{
    public static class HeaderDataBusinessFactory
    {
        public static IHeaderDataBusiness CreateBusiness(IDeviceAccess deviceAccess, IHmiContract hmiContract)
        {
            if (hmiContract.BusType == BusType.FoundationFieldbus)
            {
                // If the contract does not implement IFFHeaderDataArguments, the service is built
                // with null arguments.
                return new FFHeaderDataBusiness(hmiContract as IFFHeaderDataArguments, deviceAccess);
            }

            return null;
        }
    }
}
