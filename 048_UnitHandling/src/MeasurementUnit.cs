/*
 * Holds a measurement unit as a name, display text, key value and a linear factor/offset pair, and
 * converts values between units by passing both pairs to UnitConversion. Equality looks only at
 * name, factor and offset, so two units with different Value keys or Text can still compare equal.
 */
using Components.Contract;
using HMI.Core;
using HMI.Core.Infrastructure.Interfaces;
using System;

namespace UnitHandling
{
    public class MeasurementUnit : IExtendedMeasurementUnit
    {
        #region Construction
        /// <summary>
        /// Gives empty strings and a zero factor and offset. A zero factor makes any conversion
        /// into this unit return 0.
        /// </summary>
        public MeasurementUnit()
        {
            Name = string.Empty;
            Value = string.Empty;
            Text = string.Empty;
            Factor = 0;
            Offset = 0;
        }

        /// <summary>
        /// Name and Text are not set here and stay null unless a chaining constructor assigns them.
        /// </summary>
        public MeasurementUnit(string value, double factor, double offset)
        {
            Value = value;
            Factor = factor;
            Offset = offset;
        }

        public MeasurementUnit(string name, string value, double factor, double offset)
            : this(value, factor, offset)
        {
            this.Name = name;
        }

        public MeasurementUnit(string name, string text, string value, double factor, double offset)
            : this(value, factor, offset)
        {
            Name = name;
            Text = text;
        }

        /// <summary>
        /// Copies the name, value, factor and offset from another unit and replaces only its text.
        /// </summary>
        public MeasurementUnit(IMeasurementUnit unit, string text)
            : this(unit.Name, text, unit.Value, unit.Factor, unit.Offset)
        { }
        #endregion

        #region Interface Implementation IMeasurementUnitl
        public string Name
        {
            get;
            set;
        }

        public string Text
        {
            get;
            set;
        }

        public string Value
        {
            get;
            set;
        }

        public double Factor
        {
            get;
            set;
        }

        public double Offset
        {
            get;
            set;
        }

        public bool NegativeValuesAllowed
        { get; }


        #region Convert Functionalities
        /// <summary>
        /// Convert value with unit to another unit
        /// </summary>
        /// <param name="value">Actual value</param>
        /// <param name="destinationUnit">Unit value will converted to</param>
        /// <returns>Converted Value of given destination unit</returns>
        public double ConvertValue(double value, IExtendedMeasurementUnit destinationUnit)
        {
            // Maps the value from this unit into the basic unit, then from there into the
            // destination unit. A null destinationUnit throws at this line.
            return UnitConversion.ConvertActualValueInCustomUnit(value, this.Factor, this.Offset, destinationUnit.Factor, destinationUnit.Offset);
        }

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary> 
        /// <param name="unit">The interface <see cref="IMeasurementUnit"/> to compare with the current obj.</param>
        /// <returns></returns>
        public bool Equals(IMeasurementUnit unit)
        {
            // A unit without a Name never equals anything, not even another nameless unit.
            if (unit == null || unit.Name == null)
            {
                return false;
            }
            // Doubles are compared exactly, so equal factors computed in different ways may not
            // match. Names are compared case-sensitively.
            return unit.Factor == this.Factor
                && unit.Name.Equals(this.Name)
                && unit.Offset == this.Offset;
        }
        #endregion
        #endregion
    }
}
