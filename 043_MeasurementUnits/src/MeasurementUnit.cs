/*
 * Plain settable description of one measurement unit with a name-based equality check.
 */
using Components.Contract;

namespace MeasurementUnits
{
    class MeasurementUnit : IMeasurementUnit
    {
        public string Name { get; set; }

        public string Value { get; set; }

        public double Factor { get; set; }

        public double Offset { get; set; }

        public bool NegativeValuesAllowed { get; set; }

        public bool Equals(IMeasurementUnit unit)
        {
            // Only Name is compared; Value, Factor and Offset are ignored.
            return Name == unit.Name;
        }
    }
}
