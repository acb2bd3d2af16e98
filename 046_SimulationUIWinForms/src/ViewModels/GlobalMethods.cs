/*
 * Static helpers that turn Profibus simulation values into display text and back again. A value
 * table is a two-column string array: the first column holds display text, which may be a
 * text-table key marked with "$", and the second holds the integer code as text. GetValueIndex and
 * GetValueByIndex convert between a code and its row index, so a combo box's selected index can be
 * stored as a code. Numeric text passes through PrepareStringForParsing in ParseValue, which
 * reports text it cannot parse in a message dialog from the environment.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using HMI.Core.Infrastructure.Interfaces;

namespace Simulation.UI.WinForms.ViewModels
{
    /// <summary>
    /// Target-mode codes that the AI view model compares with simulationData.targetMode to decide
    /// which panel is enabled.
    /// </summary>
    class GlobalConst
    {
        public const int Automatic = 8;
        public const int Manual = 16;
        public const int OutOfService = 128;
    }

    public sealed class GlobalMethods
    {
        /// <summary>
        /// Text-table keys for the caption and the message of the dialog shown when numeric input
        /// cannot be parsed.
        /// </summary>
        private const string KeySimulation = "Simulation.Profibus.Simulation";
        private const string KeyInvalidNumericValue = "Simulation.Profibus.InvalidNumericValue";

        // one-dimensional array created from the first column of valueTable
        public static string[] GetValueList(string[,] valueTable, ITextTable textTable)
        {
            List<string> valueList = new List<string>();
            for (int i = 0; i < valueTable.GetLength(0); i++)
            {
                string value = valueTable[i, 0];
                // A "$" anywhere marks a text-table key; every "$" is removed and the rest is
                // looked up, so "$Key" becomes GetText("Key").
                if (value.Contains("$"))
                {
                    value = textTable.GetText(value.Replace("$", ""));
                }
                valueList.Add(value);
            }
            return valueList.ToArray();
        }

        public static string GetValue(double value, int decimalPoints)
        {
            // Builds a custom format with decimalPoints zeros after the point: 2 gives "0.00", so
            // 3.14159 prints as "3.14", using the current culture's separator.
            string decimalFormat = "0.";
            for (int i = 0; i < decimalPoints; i++)
            {
                decimalFormat = decimalFormat + "0";
            }

            return value.ToString(decimalFormat);
        }

        public static int GetValueIndex(int value, string[,] valueList)
        {
            // Codes are compared as strings with the second column, so a code of 5 matches "5" but
            // not "05"; the result is -1 when no row matches.
            string valueString = value.ToString();
            for (int i = 0; i < valueList.GetLength(0); i++)
            {
                if (valueList[i, 1] == valueString)
                {
                    return i;
                }
            }
            return -1;
        }

        public static int GetValueByIndex(int index, string[,] valueList)
        {
            int value;
            // Inverse of GetValueIndex. An index outside the table throws
            // IndexOutOfRangeException, and a code cell that is not an integer throws
            // ArgumentException.
            if (Int32.TryParse(valueList[index, 1], out value))
            {
                return value;
            }
            else
            {
                throw new ArgumentException("Invalid defined values in value table!");
            }
        }

        public static string GetUnit(int UnitCode, string[,] unitTable, ITextTable textTable)
        {
            string unitString = UnitCode.ToString();
            for (int i = 0; i < unitTable.GetLength(0); i++)
            {
                if (unitTable[i, 1] == unitString)
                {
                    string unit = unitTable[i, 0];
                    if (unit.Contains("$"))
                    {
                        unit = textTable.GetText(unit.Replace("$", ""));
                    }
                    return unit;
                }
            }
            // An unknown unit code gives an empty string rather than an error.
            return "";
        }

        public static string PrepareStringForParsing(string value)
        {
            // Both comma and dot become the current culture's decimal separator, so "1.5" and
            // "1,5" parse alike; under a comma culture both become "1,5".
            return value.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
        }

        public static double ParseValue(string value, IEnvironment env, ITextTable textTable)
        {
            double doubleValue;

            string valueParse = PrepareStringForParsing(value);

            if (Double.TryParse(valueParse, out doubleValue))
            {
                return doubleValue;
            }
            else
            {
                // On failure the user sees a dialog and NaN is returned; the setters in the AI
                // view model store that NaN as the new value.
                ShowMessage(env, textTable.GetText(KeyInvalidNumericValue), textTable.GetText(KeySimulation), ShowMessageDialogButtons.OK, ShowMessageDialogIcon.Information, ShowMessageDialogDefaultButton.Button1);
                return Double.NaN;
            }
        }

        public static ShowMessageDialogResult ShowMessage(IEnvironment env, string msg, string cap, ShowMessageDialogButtons buttons, ShowMessageDialogIcon icon, ShowMessageDialogDefaultButton defaultButton)
        {
            return env.ShowMessage(msg, cap, buttons, icon, defaultButton);
        }
    }
}
