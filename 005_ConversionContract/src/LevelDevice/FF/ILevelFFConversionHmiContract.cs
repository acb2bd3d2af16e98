using HMI.Core.Infrastructure.Interfaces;
using System.Collections.Generic;
using Conversion.Contract.LevelDevice.FF;

namespace Conversion.Contract.LevelDevice.FF
{
    /// <summary>
    ///     Level conversion contract.
    /// </summary>
    public interface ILevelFFConversionHmiContract : ILevelConversionHmiContract, IConversionHmiContract, IHmiContract
    {
        #region Properties

        /// <summary>
        /// Unit arguments read from the device.
        /// </summary>
        IEnumerable<IArgument> DeviceUnits { get; }

        /// <summary>
        ///     Argument to receive action of renew conversion table
        /// </summary>
        IArgument RenewConversionTable { get; }

        /// <summary>
        ///     List of possible renew command types with display resource key and command value.
        /// </summary>
        IDictionary<LevelFFConversionType, RenewTypeInfo> AllPossibleRenewCommands { get; }

        #endregion
    }
}
