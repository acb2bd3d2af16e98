using System.Collections.Generic;
using Components.Contract;
using HMI.Core.Infrastructure.Interfaces;

namespace ConversionPlugin.Contract
{
    /// <summary>
    /// What the conversion plug-in needs of a device, whatever its bus: the tag that names the
    /// export file and the unit classes offered for the sensor and the output side of the table.
    /// </summary>
    public interface IBaseHmiContract : IHmiContract
    {
        IArgument DeviceTag { get; }

        IEnumerable<IMeasurementUnitClass> SensorUnits { get; }

        IEnumerable<IMeasurementUnitClass> OutputUnits { get; }
    }
}
