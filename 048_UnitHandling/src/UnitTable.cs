using Components.Contract;
using HMI.Core.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;

namespace UnitHandling
{
    /// <summary>
    /// Helper table for <see cref="MeasurementUnit"/> elements.
    /// </summary>
    public class UnitTable
    {
        private Dictionary<string, MeasurementUnit> units;
        private ITextTable textTable;

        /// <summary>
        /// Creates a unit table.
        /// </summary>
        /// <param name="contractUnits">The units specified in the UX model.</param>
        /// <param name="textTable">The text table.</param>
        public UnitTable(IEnumerable<IMeasurementUnit> contractUnits, ITextTable textTable)
        {
            this.units = new Dictionary<string, MeasurementUnit>();
            this.textTable = textTable;

            foreach (var unit in contractUnits)
            {
                // An unnamed unit gets empty text without consulting the text table.
                var unitText = string.IsNullOrEmpty(unit.Name) ? string.Empty : textTable.GetText(unit.Name, "");
                var tableUnit = new MeasurementUnit(unit, unitText);
                // Units are keyed by Value. A duplicate Value makes Add throw and aborts
                // construction.
                this.units.Add(tableUnit.Value, tableUnit);
            }
        }

        /// <summary>
        /// Gets the text for a measurement key.
        /// </summary>
        /// <param name="measurementKey">The language independent measurement key.</param>
        /// <returns>A measurement unit that used.</returns>
        public MeasurementUnit GetMeasurementUnit(string measurementKey)
        {
            MeasurementUnit measurementUnit;
            if (this.units.TryGetValue(measurementKey, out measurementUnit))
            {
                return measurementUnit;
            }

            // An unknown key returns a new placeholder unit with the "to be defined" text and zero
            // factor and offset, not a shared instance.
            if (textTable != null)
                return new MeasurementUnit() { Text = textTable.GetText("UnitHandling.ToBeDefined", "") };

            // Reached only when the key is unknown and the table was constructed with a null text
            // table.
            throw new InvalidOperationException($"The unit '{measurementKey}' or the default measurement text was not found in the table");
        }
    }
}
