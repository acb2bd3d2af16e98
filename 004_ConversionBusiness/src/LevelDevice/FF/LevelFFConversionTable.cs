/*
 * Builds a Level FF conversion table from a device contract in a single pass in the constructor.
 * That pass sets the input unit, conversion info, output unit, rows, size and validity. The output
 * unit comes from the unit class of the conversion function that matches the current table type,
 * and the rows come from consecutive sensor list pairs.
 */
using System.Collections.Generic;
using System.Linq;
using Conversion.Contract.LevelDevice.FF;
using Conversion.Business.Interfaces;
using Conversion.Contract;

namespace Conversion.Business.LevelDevice.FF
{
    /// <summary>
    /// Level FF specific conversion table
    /// </summary>
    public class LevelFFConversionTable : ConversionTable
    {
        #region Public Methods

        public LevelFFConversionTable(ILevelFFConversionHmiContract contract)
        {
            UpdateFromDevice(contract);
        }

        #endregion

        #region Private Methods

        private void UpdateFromDevice(ILevelFFConversionHmiContract contract)
        {
            // Set input unit
            InputUnit = contract.LengthsUnits.FirstOrDefault(u => u.Value == contract.LengthUnit.Value);
            // Set output table
            var tableInfo = contract.ConversionFunctions.FirstOrDefault(i => i.ConversionInfo.Value == contract.ConversionTableType.Value);
            // When no conversion function matches the current table type, Conversion and
            // OutputUnit stay null.
            if (tableInfo != null)
            {
                Conversion = new ConversionInfo() { Value = tableInfo.ConversionInfo.Value, Name = tableInfo.ConversionInfo.Name };
                foreach (var info in contract.DeviceUnits)
                {
                    // Tries each device unit in order and keeps the first one found in the table's
                    // unit class; if none match, OutputUnit ends null.
                    OutputUnit = tableInfo.UnitClass.Units.FirstOrDefault(i => i.Value == info.Value);
                    if (OutputUnit != null)
                        break;
                }
            }
            // Set entries
            Entries = new List<IConversionTableRow>();
            // Sensors are read as (input, output) pairs; the bound i < Length - 1 drops a trailing
            // unpaired entry, e.g. 5 sensors give rows from indices 0/1 and 2/3 only.
            for (int i = 0; i < contract.SensorList.Length - 1; i += 2)
            {
                // A failed TryParse leaves 0, so an unparsable sensor value becomes 0 rather than
                // null or an error.
                double.TryParse(contract.SensorList[i].Value, out double inValue);
                double.TryParse(contract.SensorList[i + 1].Value, out double outValue);

                IConversionTableRow row = new ConversionTableRow()
                {
                    InputValue = inValue,
                    OutputValue = outValue
                };

                Entries.Add(row);
            }

            // Set table size and other attributes
            TableSize = int.Parse(contract.ConversionTableSize.Value);
            // Only the exact string "0" marks the table invalid; any other value counts as valid.
            IsValid = contract.IsConversionTableValid.Value == "0" ? false : true;
        }

        #endregion
    }
}
