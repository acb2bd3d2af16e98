/*
 * Declares what a conversion HMI exposes, all read-only: device-bound arguments for the conversion
 * table and sensors, the input and output unit classes, device identity, and the conversion
 * functions on offer.
 */
using System.Collections.Generic;
using Components.Contract;
using HMI.Core.Infrastructure.Interfaces;

namespace Conversion.Contract
{
    /// <summary>
    ///     Interface for conversion HMI.
    /// </summary>
    public interface IConversionHmiContract : IHmiContract
    {
        #region Properties

        IArgument ConversionTableSize { get; }

        IArgument IsConversionTableValid { get; }

        IArgument[] SensorList { get; }

        IMeasurementUnitClass InputUnitClass { get; }

        IMeasurementUnitClass OutputUnitClass { get; }

        /// <summary>
        /// Each function pairs a unit class with the named command that selects it.
        /// </summary>
        IEnumerable<IConversionFunction> ConversionFunctions { get; }

        string DeviceName { get; }

        int DeviceType { get; }

        #endregion
    }
}
