/*
 * Builds MeasurementUnit objects from the rows of a named information set supplied by
 * IEnvironment, one unit per row, reading the fixed column keys.
 */
using HMI.Core.Infrastructure.Interfaces;
using System.Collections.Generic;

namespace UnitHandling
{
    public class MeasurmentUnitHelper
    {
        public static List<MeasurementUnit> LoadUnits(IEnvironment environment, string tableName)
        {

            var units = new List<MeasurementUnit>();

            var items = environment.GetInformationSet(tableName);
            // A null or empty set yields an empty list, never null.
            if (items != null && items.Count > 0)
            {
                foreach (var item in items)
                {
                    var unit = GetMeasurementUnit(item);
                    units.Add(unit);
                }
            }

            return units;
        }

        public static MeasurementUnit GetMeasurementUnit(KeyValuePair<string, IDictionary<string, string>> item)
        {
            // Text keeps the parameterless constructor's empty string. A blank Factor or Offset
            // cell becomes 0.
            var unit = new MeasurementUnit
            {
                Value = item.Value["Value"],
                Name =  item.Value["Name"],
                Factor = !string.IsNullOrEmpty(item.Value["Factor"]) ? UnitConversion.StringToDouble(item.Value["Factor"]) : 0,
                Offset = !string.IsNullOrEmpty(item.Value["Offset"]) ? UnitConversion.StringToDouble(item.Value["Offset"]) : 0
            };
            return unit;
        }
    }


}
