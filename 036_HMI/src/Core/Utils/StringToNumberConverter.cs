/*
 * Converts numeric text between the current Windows culture's separators and the invariant
 * culture's separators, and parses text to numbers whatever separator it uses. The four separator
 * fields are read when an instance is built and read again whenever Windows reports a locale
 * change, so both conversion methods use the separators of the latest locale. Each conversion
 * first checks with IsNumber that the text parses in the source culture, and otherwise returns the
 * text unchanged. The IgnoreCulture parsers turn every comma into a dot and parse with the
 * invariant culture; on any failure they log it and return zero. TruncateDouble cuts a value to a
 * fixed count of decimals.
 */
using HMI.Core.Infrastructure.Interfaces;
using Microsoft.Win32;
using System;
using System.Globalization;

namespace HMI.Core.Utils { 
    public class StringToNumberConverter : IStringToNumberConverter
    {
        /// <summary>
        /// The conversion methods take their separators from these snapshot fields, while IsNumber
        /// reads CultureInfo.CurrentCulture itself.
        /// </summary>
        private string invariantDecimalSeparator = NumberFormatInfo.InvariantInfo.NumberDecimalSeparator;
        private string invariantNumberGroupSeparator = NumberFormatInfo.InvariantInfo.NumberGroupSeparator;
        private string currentCultureNumberDecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        private string currentCultureNumberGroupSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator;

        public StringToNumberConverter()
        {
           // UserPreferenceChanged is a static event, so it holds a reference to this instance for
           // as long as the handler stays attached.
           SystemEvents.UserPreferenceChanged +=SystemEvents_UserPreferenceChanged;
        }

        /// <summary>
        /// Take the new changes from Windows locale
        /// </summary>
        private void SystemEvents_UserPreferenceChanged(object sender, UserPreferenceChangedEventArgs e)
        {
            if (e.Category == UserPreferenceCategory.Locale)
            {
                // ClearCachedData drops the culture data that .NET cached from the user's
                // settings; without it CurrentCulture would still report the old separators after
                // the change.
                CultureInfo.CurrentCulture.ClearCachedData();
                invariantDecimalSeparator = NumberFormatInfo.InvariantInfo.NumberDecimalSeparator;
                invariantNumberGroupSeparator = NumberFormatInfo.InvariantInfo.NumberGroupSeparator;
                currentCultureNumberDecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                currentCultureNumberGroupSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator;
            }
        }

        /// <summary>
        /// Checks if input string is a number.        
        /// </summary>
        /// <param name="input"> Input string.</param>
        /// <param name="culture">Culture Info.</param>
        /// <returns></returns>
        private bool IsNumber(string input, CultureInfo culture)
        {
            // Each TryParse allows any NumberStyles (whitespace, signs, thousands, currency
            // symbol, exponent, parentheses), and the first success returns true. A null input
            // fails every parse, so both callers return null unchanged.
            if (double.TryParse(Convert.ToString(input, culture), NumberStyles.Any, culture.NumberFormat, out _))
                return true;
            if (int.TryParse(Convert.ToString(input, culture), NumberStyles.Any, culture.NumberFormat, out _))
                return true;
            if (decimal.TryParse(Convert.ToString(input, culture), NumberStyles.Any, culture.NumberFormat, out _))
                return true;
            if (byte.TryParse(Convert.ToString(input, culture), NumberStyles.Any, culture.NumberFormat, out _))
                return true;
            return false;
        }

        /// <summary>
        /// Replaces current culture info decimal separator with invariant culture separator.
        /// </summary>
        /// <param name="currentCultureStringNumber">A string that may contain a number separated with current culture's decimal separator.</param>
        public string CurrentCultureNumberToInvariantNumber(string currentCultureStringNumber)
        {
            // The result defaults to the unchanged input, and that is what comes back when the
            // text is not a number in the current culture, e.g. "abc" stays "abc".
            string output = currentCultureStringNumber;
            if (IsNumber(currentCultureStringNumber, CultureInfo.CurrentCulture))
            {
                try
                {
                    // Group separators are swapped on each side of the decimal one. For example, with
                    // current "." group and "," decimal, "1.234,5" becomes "1,234" + "." + "5",
                    // that is "1,234.5".
                    output = currentCultureStringNumber.Replace(currentCultureNumberGroupSeparator, invariantNumberGroupSeparator);
                    // Only the last occurrence is replaced, and it is located in the original text,
                    // because after the group swap the same character may also stand for a group separator.
                    int decimalSeparatorIndex = currentCultureStringNumber.LastIndexOf(currentCultureNumberDecimalSeparator);
                    // With no decimal separator, e.g. "1.234" in a culture with "." as group
                    // separator, only the group swap applies and the result is "1,234".
                    if (decimalSeparatorIndex >= 0)
                        output = currentCultureStringNumber.Substring(0, decimalSeparatorIndex).Replace(currentCultureNumberGroupSeparator, invariantNumberGroupSeparator) + invariantDecimalSeparator + currentCultureStringNumber.Substring(decimalSeparatorIndex + currentCultureNumberDecimalSeparator.Length).Replace(currentCultureNumberGroupSeparator, invariantNumberGroupSeparator);
                }
                catch (Exception exc)
                {
                    // Any exception is logged with its stack trace, and the value built so far is
                    // returned instead of being thrown.
                    Logger.Error(string.Format("{0}{1}{2}", exc.Message, Environment.NewLine, exc.StackTrace));
                }
            }
            return output;
        }

        /// <summary>
        /// Replaces invariant culture info decimal separator with current culture separator.
        /// </summary>
        /// <param name="invariantStringNumber">A string that may contain a number separated with invariant culture's decimal separator.</param>
        public string InvariantNumberToCurrentCultureNumber(string invariantStringNumber)
        {
            string output = invariantStringNumber;
            // The check uses the invariant culture because the input is expected in invariant
            // form; e.g. "1,234.5" passes and is then rewritten with the current culture's
            // separators.
            if (IsNumber(invariantStringNumber, CultureInfo.InvariantCulture))
            {
                try
                {
                    // This mirrors the conversion above. For example, going to a
                    // "," decimal culture, "1,234.5" becomes "1.234" + "," + "5", that is "1.234,5".
                    output = invariantStringNumber.Replace(invariantNumberGroupSeparator, currentCultureNumberGroupSeparator);
                    // The position is searched in the original text so the group swap on the line
                    // before cannot affect it; when none is found, the group-swapped text is the
                    // result.
                    int decimalSeparatorIndex = invariantStringNumber.LastIndexOf(invariantDecimalSeparator);
                    if (decimalSeparatorIndex >= 0)
                        output = invariantStringNumber.Substring(0, decimalSeparatorIndex).Replace(invariantNumberGroupSeparator, currentCultureNumberGroupSeparator) + currentCultureNumberDecimalSeparator + invariantStringNumber.Substring(decimalSeparatorIndex + invariantDecimalSeparator.Length).Replace(invariantNumberGroupSeparator, currentCultureNumberGroupSeparator);
                }
                catch (Exception exc)
                {
                    Logger.Error(string.Format("{0}{1}{2}", exc.Message, Environment.NewLine, exc.StackTrace));
                }
            }
            return output;
        }


        public double TruncateDouble(double value, int precision)
        {
            double factor = (double) Math.Pow(10, precision);
            // Worked example: 3.14159 with precision 2 gives factor 100, then 314.159, then 314,
            // then 3.14. Truncation goes toward zero, so -3.149 gives -3.14, not -3.15.
            return Math.Truncate(factor*value)/factor;
        }

        #region NUMBER CONVERSION FUNCTIONS

        public double StringToTruncateDoubleIgnoreCulture(string d, int precision)
        {
            // A parse failure gives 0 here, and 0 truncates to 0.
            double doubleResult = StringToDoubleIgnoreCulture(d);
            return TruncateDouble(doubleResult, precision);
        }

        public double StringToDoubleIgnoreCulture(string d)
        {
            double doubleResult = 0;
            try
            {
                // Every comma becomes a dot before the invariant parse, so "1,5" and "1.5" both
                // give 1.5. Text with both, like "1,234.5", becomes "1.234.5", fails, and 0 is
                // returned. A null d throws on Replace and is caught the same way.
                doubleResult = Double.Parse(d.Replace(",", "."), CultureInfo.InvariantCulture);
            }
            catch (Exception ex)
            {
                Logger.Error("StringToDoubleIgnoreCulture failed:" + ex.Message);
            }
            return doubleResult;
        }

        public float StringToFloatIgnoreCulture(string d)
        {
            float floatResult = 0;
            try
            {
                // Same comma-to-dot conversion as the double parser, applied to float.
                floatResult = float.Parse(d.Replace(",", "."), CultureInfo.InvariantCulture);
            }
            catch (Exception ex)
            {
                Logger.Error("StringToFloatIgnoreCulture failed:" + ex.Message);
            }
            return floatResult;
        }

        public int StringToIntIgnoreCulture(string d)
        {
            int intResult = 0;
            try
            {
                // int.Parse with the invariant culture rejects a "." in the text, so after the
                // replacement "1,5" fails and 0 is returned.
                intResult = int.Parse(d.Replace(",", "."), CultureInfo.InvariantCulture);
            }
            catch (Exception ex)
            {
                Logger.Error("StringToIntIgnoreCulture failed:" + ex.Message);
            }
            return intResult;
        }

        public ushort StringToUInt16IgnoreCulture(string d)
        {
            ushort shortResult = 0;
            try
            {
                // Out-of-range text such as "70000" throws OverflowException for ushort, which is
                // caught and gives 0.
                shortResult = ushort.Parse(d.Replace(",", "."), CultureInfo.InvariantCulture);
            }
            catch (Exception ex)
            {
                Logger.Error("StringToIntIgnoreCulture failed:" + ex.Message);
            }
            return shortResult;
        }

        public byte StringToByteIgnoreCulture(string d)
        {
            byte byteResult = 0;
            try
            {
                // Likewise "256" overflows a byte and gives 0.
                byteResult = byte.Parse(d.Replace(",", "."), CultureInfo.InvariantCulture);
            }
            catch (Exception ex)
            {
                Logger.Error("StringToIntIgnoreCulture failed:" + ex.Message);
            }
            return byteResult;
        }
        #endregion
    }

}
