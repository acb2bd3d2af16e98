using System;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents String to Number converter class
    /// </summary>
    public interface IStringToNumberConverter
    {
        /// <summary>
        /// Conversion of current culture number string to invariant culture number string
        /// </summary>
        /// <param name="currentCultureStringNumber">Input number string based on current culture</param>
        /// <returns>Invariant string based on input number string</returns>
        string CurrentCultureNumberToInvariantNumber(string currentCultureStringNumber);

        /// <summary>
        /// Conversion of invariant culture number string to current culture number string
        /// </summary>
        /// <param name="invariantStringNumber">Input number string based on invariant culture</param>
        /// <returns>String representation of number in current culture format</returns>
        string InvariantNumberToCurrentCultureNumber(string invariantStringNumber);

        /// <summary>
        /// Truncate Double to a given precision
        /// </summary>
        /// <param name="value">Double value to be converted based on current culture</param>
        /// <param name="precision">Precision value to convert Double up to required decimal places</param>
        /// <returns>Number of Truncate Double in double</returns>
        double TruncateDouble(double value, int precision);

        /// <summary>
        /// Conversion of current culture number string to invariant culture Truncate Double value
        /// </summary>
        /// <param name="d">Input string based on current culture</param>
        /// <param name="precision">Precision value to convert Double up to required decimal places</param>
        /// <returns>String representation of Truncate Double in invariant culture</returns>
        double StringToTruncateDoubleIgnoreCulture(string d, int precision);

        /// <summary>
        /// Conversion of current culture number string to invariant culture double value
        /// </summary>
        /// <param name="d">Input string based on current culture</param>
        /// <returns>String representation of Double in invariant culture</returns>
        double StringToDoubleIgnoreCulture(string d);

        /// <summary>
        /// Conversion of current culture number string to invariant culture float value
        /// </summary>
        /// <param name="d">Input string based on current culture</param>
        /// <returns>String representation of float in invariant culture</returns>
        float StringToFloatIgnoreCulture(string d);

        /// <summary>
        /// Conversion of current culture number string to invariant culture integer value
        /// </summary>
        /// <param name="d">Input string based on current culture</param>
        /// <returns>String representation of integer in invariant culture</returns>
        int StringToIntIgnoreCulture(string d);

        /// <summary>
        /// Conversion of current culture number string to invariant culture unsigned integer value
        /// </summary>
        /// <param name="d">Input string based on current culture</param>
        /// <returns>String representation of unsigned integer in invariant culture</returns>
        ushort StringToUInt16IgnoreCulture(string d);

        /// <summary>
        /// Conversion of current culture number string to invariant culture byte value
        /// </summary>
        /// <param name="d">Input string based on current culture</param>
        /// <returns>String representation of byte in invariant culture</returns>
        byte StringToByteIgnoreCulture(string d);
    }
}
