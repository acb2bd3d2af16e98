/*
 * Converts values through a linear basic unit. A value in one unit is multiplied by its factor and
 * reduced by its offset, then mapped into the target unit by the inverse formula. The class also
 * parses numeric strings, accepting a comma as the decimal separator and returning 0 on failure.
 */
using HMI.Core;
using System;
using System.Globalization;

namespace UnitHandling
{
    /// <summary>
    /// This class is used for the unit conversion.
    /// </summary>
    public static class UnitConversion
    {
        public static double CalculateValueInBasicUnit(double value, double factor, double offset)
        {
            return (value * factor) - offset;
        }

        public static double CalculateValueInCustomUnit(double value, double factor, double offset)
        {
            // This is the inverse of CalculateValueInBasicUnit. A zero factor returns 0 instead of
            // dividing by zero.
            if (factor != 0)
            {
                return (value + offset) / factor;
            }

            return 0;
        }

        public static double ConvertActualValueInCustomUnit(double actualValue, double actualFactor, double actualOffset,
            double customFactor, double customOffset)
        {
            // For example, 10 with factor 2 and offset 4 gives a basic value of 16. Converted into
            // factor 4 and offset 0, that becomes 4.
            var basicValue = CalculateValueInBasicUnit(actualValue, actualFactor, actualOffset);
            return CalculateValueInCustomUnit(basicValue, customFactor, customOffset);
        }

        public static double ConvertActualValueInCustomUnit(double actualValue, Components.Contract.IMeasurementUnit actualUnit,
            Components.Contract.IMeasurementUnit customUnit)
        {
            var basicValue = CalculateValueInBasicUnit(actualValue, actualUnit.Factor, actualUnit.Offset);
            return CalculateValueInCustomUnit(basicValue, customUnit.Factor, customUnit.Offset);
        }

        public static double StringToDouble(string stringValue)
        {
            var val = 0.0;

            try
            {
                // Every comma becomes a dot, so "1,5" parses as 1.5. Any parse error, null input
                // included, leaves the result at 0.
                val = double.Parse(stringValue.Replace(",", "."), CultureInfo.InvariantCulture);
            }
            catch (Exception) { /* ignore */ }

            return val;
        }

        public static int StringToInt(string stringValue)
        {
            int val = 0;

            try
            {
                // Decimal input such as "1,5" becomes "1.5", which int.Parse rejects, so the error
                // is logged and 0 is returned.
                val = int.Parse(stringValue.Replace(",", "."), CultureInfo.InvariantCulture);
            }
            catch (Exception ex)
            {
                Logger.Error($"{ex.Message}{Environment.NewLine}{ex.StackTrace}", null);
            }

            return val;
        }
    }
}
