/*
 * Pairs a name fixed at construction with a settable sequence of units.
 */
using System.Collections.Generic;
using Components.Contract;

namespace MeasurementUnits
{
    internal class MeasurementUnitClass : IMeasurementUnitClass
    {
        public MeasurementUnitClass(string name)
        {
            Name = name;
        }

        public string Name { get; }

        /// <summary>
        /// The constructor does not set this, so it is null until assigned.
        /// </summary>
        public IEnumerable<IMeasurementUnit> Units { get; set; }
    }
}
