/*
 * Extends the conversion HMI with level-specific choices. There is one argument per unit kind
 * (length, mass, volume, volume flow) plus the table type argument. Each unit argument has a
 * matching collection of measurement units.
 */
using System.Collections.Generic;
using Components.Contract;
using HMI.Core.Infrastructure.Interfaces;

namespace Conversion.Contract.LevelDevice
{
    public interface ILevelConversionHmiContract : IConversionHmiContract, IHmiContract
    {
        #region Properties

        IArgument LengthUnit { get; }

        IArgument MassUnit { get; }

        IArgument VolumeUnit { get; }

        IArgument VolumeFlowUnit { get; }

        IArgument ConversionTableType { get; }

        /// <summary>
        /// Each collection below pairs by name with one of the unit arguments above.
        /// </summary>
        IEnumerable<IMeasurementUnit> LengthsUnits { get; }

        IEnumerable<IMeasurementUnit> MassUnits { get; }

        IEnumerable<IMeasurementUnit> VolumeUnits { get; }

        IEnumerable<IMeasurementUnit> VolumeFlowUnits { get; }

        #endregion
    }
}
