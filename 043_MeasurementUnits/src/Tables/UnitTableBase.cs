/*
 * Abstract base for unit tables that fills its unit classes once, at construction, through a hook
 * each subclass overrides.
 */
using System.Collections.Generic;
using Components.Contract;

namespace MeasurementUnits.Tables
{
    abstract class UnitTableBase : IUnitTable
    {
        protected abstract IEnumerable<IMeasurementUnitClass> CreateUnitClasses();

        public UnitTableBase()
        {
            // The override runs before the subclass constructor body. The sequence is kept as
            // returned, so a lazy one is re-evaluated on each enumeration.
            this.UnitClasses = CreateUnitClasses();
        }

        public IEnumerable<IMeasurementUnitClass> UnitClasses { get; }
    }
}
