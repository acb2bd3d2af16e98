/*
 * Serves unit lookups from one unit table: the constructor flattens every unit class's units into
 * a single list, and lookups scan it linearly, returning null when nothing matches.
 */
using Components.Contract;
using MeasurementUnits.Tables;
using System.Collections.Generic;
using System.Linq;

namespace MeasurementUnits
{
    class UnitService : IUnitService
    {
        public UnitService(IUnitTable unitTable)
        {
            this.unitTable = unitTable;
            UnitClasses = unitTable.UnitClasses;
            units = new List<IMeasurementUnit>();
            foreach (var unitClass in UnitClasses)
                units.AddRange(unitClass.Units);
        }

        public IMeasurementUnit GetUnit(string unitCode)
        {
            // Matches by the unit code held in Value, not Name; with duplicate codes the unit from
            // the earliest class wins.
            return units.FirstOrDefault(unit => unit.Value == unitCode);
        }

        public IEnumerable<IMeasurementUnit> Units
        {
            get
            {
                return units;
            }
        }

        public IMeasurementUnitClass GetUnitClass(string name)
        {
            return UnitClasses.FirstOrDefault(unitClass => unitClass.Name == name);
        }

        public IEnumerable<IMeasurementUnitClass> UnitClasses { get; private set;}

        private IUnitTable unitTable;
        private List<IMeasurementUnit> units;
    }
}
