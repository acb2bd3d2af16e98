using System;
using System.Linq;
using System.Text;

namespace HMI.Core.Infrastructure
{
    using HMI.Core.Infrastructure.Interfaces;

    /// <summary>
    /// Represents extendion method on <see cref="IArgument"/>.
    /// </summary>
    public static class ArgumentExtensions
    {
        #region Argument

        #region ======== SETTER ==========

        /// <summary>
        /// Sets the value of the argument from an int.
        /// </summary>
        /// <param name="argument">Argument to set the value into.</param>
        /// <param name="intValue">int value.</param>
        public static void SetValueFromInt(this IArgument argument, int intValue)
        {
            // Uses the current culture, so the text can differ between machines that read it back.
            argument.Value = intValue.ToString();
        }

        #endregion //SETTER

        #region ======== GETTER ==========

        /// <summary>
        /// Returns the value of the argument as an int.
        /// </summary>
        /// <param name="argument">Argument from which to get the value.</param>
        /// <returns>int value.</returns>
        public static int GetValueAsInt(this IArgument argument)
        {
            // Text that does not parse as an int, including null, gives 0, so a failed parse looks
            // like a real zero.
            return StringAsInt(argument.Value);
        }

        #endregion //GETTER

        #region ======== SETTER ==========

        /// <summary>
        /// Sets the value of the argument from a double.
        /// </summary>
        /// <param name="argument">Argument to set the value into.</param>
        /// <param name="doubleValue">double value.</param>
        public static void SetValueFromDouble(this IArgument argument, double doubleValue)
        {
            // Current culture formatting; for example 1.5 becomes "1,5" under a German culture,
            // and a reader using another culture may then parse a different number.
            argument.Value = doubleValue.ToString();
        }

        #endregion //SETTER

        #region ======== GETTER ==========

        /// <summary>
        /// Returns the value of the argument as a double.
        /// </summary>
        /// <param name="argument">Argument from which to get the value.</param>
        /// <returns>double value.</returns>
        public static double GetValueAsDouble(this IArgument argument)
        {
            // Text that does not parse as a double gives 0.0. The parse uses the current culture,
            // so "1.5" read under a comma-decimal culture does not give 1.5.
            return StringAsDouble(argument.Value);
        }

        #endregion //GETTER

        #region ======== SETTER ==========

        /// <summary>
        /// Sets the value of the argument from a byte.
        /// </summary>
        /// <param name="argument">IArgument to set the value into.</param>
        /// <param name="byteValue">byte value.</param>
        public static void SetValueFromByte(this IArgument argument, byte byteValue)
        {
            argument.Value = byteValue.ToString();
        }

        #endregion

        #region ======== GETTER ==========

        /// <summary>
        /// Returns the value of the argument as a byte.
        /// </summary>
        /// <param name="argument">Argument from which to get the value.</param>
        /// <returns>byte value.</returns>
        public static byte GetValueAsByte(this IArgument argument)
        {
            // Unlike the int and double getters, this throws on text that is not a number or lies
            // outside 0..255, for example "300". Null returns 0.
            return Convert.ToByte(argument.Value);
        }
        #endregion

        #region Helper Methods
        /// <summary>
        /// Method to check is string is valid int or not.
        /// </summary>        
        /// <param name="str">Input string</param>
        /// <param name="defaultValue">Default int value</param>
        /// <returns>Returns int</returns>
        static int StringAsInt(string str, int defaultValue = default(int))
        {
            int val;
            if (Int32.TryParse(str, out val))
            {
                return val;
            }
            return defaultValue;
        }

        /// <summary>
        /// Method to check is string is valid double or not.
        /// </summary>        
        /// <param name="str">Input string</param>
        /// <param name="defaultValue">Default double value</param>
        /// <returns>Returns double</returns>
        static double StringAsDouble(string str, double defaultValue = default(double))
        {
            double val;
            if (Double.TryParse(str, out val))
            {
                return val;
            }
            return defaultValue;
        }
        #endregion
        #endregion //Argument

        /// <summary>
        /// Returns debug description of the argument.
        /// </summary>
        /// <param name="argument">Argument to process.</param>
        /// <returns>Debug description.</returns>
        public static string ToDebugString(this IArgument argument)
        {
            // ArgumentType is formatted by name; null string members show as empty.
            return string.Format("Id={0}, CommunicationId={1}, Value={2}, DisplayValue={3}, Label={4}, IsValid={5}, Type={6}, IsVisible={7}, Range={8}"
                                , argument.Id, argument.CommunicationId, argument.Value, argument.DisplayValue, argument.Label, argument.IsValid, argument.ArgumentType.ToString(), argument.IsVisible, argument.Range);
        }

        /// <summary>
        /// Returns debug description of the argument array.
        /// </summary>
        /// <param name="arguments">Argument array to process.</param>
        /// <returns>Debug description.</returns>
        public static string ToDebugString(this IArgument[] arguments)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < arguments.Length; i++)
            {
                // Newlines go only between entries, so the result has no trailing line break and
                // an empty array gives "".
                if (i > 0)
                {
                    sb.AppendLine();
                }

                sb.Append(ToDebugString(arguments[i]));
            }
            return sb.ToString();
        }

        /// <summary>
        /// Returns index of the first <see cref="IArgument"/> with the supplied value.
        /// </summary>
        /// <param name="arguments">Array of arguments to process.</param>
        /// <param name="argumentValue">Value to look for.</param>
        /// <returns>Index of <see cref="IArgument"/>.</returns>
        public static int FirstIndexOfValue(this IArgument[] arguments, string argumentValue)
        {
            for (int i = 0; i < arguments.Length; i++)
            {
                // Ordinal string equality, so a value that differs only in case or culture
                // formatting does not match.
                if (arguments[i].Value == argumentValue)
                {
                    return i;
                }
            }

            // -1 means no argument has that value.
            return -1;
        }

        /// <summary>
        /// Returns sub-array of <see cref="IArgument"/>.
        /// </summary>
        /// <param name="arguments">Source array.</param>
        /// <param name="index">Index.</param>
        /// <param name="length">Sub-array length.</param>
        /// <returns>Sub-array.</returns>
        public static IArgument[] SubArray(this IArgument[] arguments, int index, int length)
        {
            IArgument[] result = new IArgument[length];
            // Only references are copied, so the sub-array shares argument objects with the
            // source. It throws when index plus length runs past the source.
            Array.Copy(arguments, index, result, 0, length);
            return result;
        }

        /// <summary>
        /// Updates arguments from another array.
        /// </summary>
        /// <param name="toArguments">Target arguments.</param>
        /// <param name="fromArguments">Source arguments.</param>
        public static bool Update(this IArgument[] toArguments, IArgument[] fromArguments)
        {
            bool retVal = false;

            // Only the shorter array's length is walked; extra elements in either array are
            // ignored.
            int length = Math.Min(toArguments.Length, fromArguments.Length);
            for (int i = 0; i < length; i++)
            {
                if (ShallUpdate(toArguments[i], fromArguments[i]))
                {
                    // Copies only the fields listed in the single-argument Update; Label, Comment
                    // and validation state stay as they were.
                    toArguments[i].Update(fromArguments[i]);
                    retVal = true;
                }
            }
            return retVal;
        }

        /// <summary>
        /// Updates arguments Language based on another array.
        /// </summary>
        /// <param name="toArguments">Target arguments.</param>
        /// <param name="fromArguments">Source arguments.</param>
        public static bool UpdateLanguage(this IArgument[] toArguments, IArgument[] fromArguments)
        {
            var retVal = false;

            int length = Math.Min(toArguments.Length, fromArguments.Length);
            for (int i = 0; i < length; i++)
            {
                toArguments[i].UpdateLanguage(fromArguments[i]);
                // Reports true whenever at least one pair exists, even if the single-argument call
                // returned false because of a null element.
                retVal = true;
            }

            return retVal;
        }

        /// <summary>
        /// Updates argument language if both are same as input instead of value etc.
        /// </summary>
        /// <param name="toArgument">Target argument.</param>
        /// <param name="fromArgument">Source argument.</param>
        /// <returns>Returns the update status.</returns>
        public static bool UpdateLanguage(this IArgument toArgument, IArgument fromArgument)
        {
            if (toArgument == null || fromArgument == null)
            {
                return false;
            }

            toArgument.Label = fromArgument.Label;
            toArgument.Comment = fromArgument.Comment;
            toArgument.ErrorMessage = fromArgument.ErrorMessage;

            return true;
        }

        /// <summary>
        /// Updates argument from another.
        /// </summary>
        /// <param name="toArgument">Target argument.</param>
        /// <param name="fromArgument">Source argument.</param>
        /// <returns>Returns updation status.</returns>
        public static bool Update(this IArgument toArgument, IArgument fromArgument)
        {
            if (toArgument == null || fromArgument == null)
            {
                return false;
            }

            // Overwrites CommunicationId too, so the target is relinked to the source's device
            // item.
            toArgument.Value = fromArgument.Value;
            toArgument.DisplayValue = fromArgument.DisplayValue;
            toArgument.CommunicationId = fromArgument.CommunicationId;
            toArgument.DefaultValue = fromArgument.DefaultValue;
            toArgument.Range = fromArgument.Range;
            toArgument.Unit = fromArgument.Unit;
            toArgument.IsModified = fromArgument.IsModified;
            toArgument.IsVisible = fromArgument.IsVisible;

            return true;
        }

        /// <summary>
        /// Checks whether this argument should be updated with other.
        /// </summary>
        /// <param name="thisArgument">This argument.</param>
        /// <param name="thatArgument">Other argument.</param>
        /// <returns>Indicates whether this argument should be updated with other.</returns>
        public static bool ShallUpdate(this IArgument thisArgument, IArgument thatArgument)
        {
            // A DoNotUpdate target is never overwritten, whatever the source holds.
            if (thisArgument == null || thatArgument == null || thisArgument.DoNotUpdate)
            {
                return false;
            }
            // Ordinal-independent comparison with the current culture; null equals null here.
            if (String.Compare(thisArgument.Value, thatArgument.Value) == 0)
            {
                if (thisArgument.IsVisible.Equals(thatArgument.IsVisible))
                {
                    // An update is needed only when Value or IsVisible differ, or else when
                    // DisplayValue differs.
                    return (String.Compare(thisArgument.DisplayValue, thatArgument.DisplayValue) != 0);
                }
            }
            return true;
        }
    }
}
