using System.Collections.Generic;
using HMI.Core.Infrastructure.Interfaces;
using UnitHandling;

namespace NE107.Business.Bus
{
    /// <summary>
    /// A measurement that the status panel can show: its value, its unit code and the units the
    /// code can stand for.
    /// </summary>
    public class MeasurementArgs
    {
        public MeasurementArgs(IArgument valueMeasurement, IArgument unitValue, List<MeasurementUnit> availableUnits)
        {
            this.ValueMeasurement = valueMeasurement;
            this.UnitValue = unitValue;
            this.AvailableUnits = availableUnits;
        }

        public IArgument ValueMeasurement { get; private set; }

        public IArgument UnitValue { get; private set; }

        public List<MeasurementUnit> AvailableUnits { get; private set; }
    }
}
