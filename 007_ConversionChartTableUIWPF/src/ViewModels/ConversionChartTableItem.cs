/*
 * Represents one row of the conversion table as two nullable doubles, from which IsValidItem (both
 * set) and IsNonEmpty (at least one set) are derived. IEditableObject support snapshots the row in
 * BeginEdit so that CancelEdit can restore it; CancelEdit and EndEdit do nothing unless BeginEdit
 * ran first. Rows are read from and written to semicolon-separated CSV lines with
 * invariant-culture numbers, and IsSelected carries the row's selection state.
 */
using ConversionChartTable.ViewModel.Common.Interfaces;
using HMI.Core;
using HMI.UI.Utils;
using System;
using System.ComponentModel;
using System.Globalization;

namespace ConversionChartTable.UI.WPF.ViewModels
{
    /// <summary>
    /// This class represents a row in the ConversionChartTable, it may be 'empty' (e.g. one value missing) or valid.
    /// </summary>
    public class ConversionChartTableItem : NotificationObject, IEditableObject, IConversionItem
    {
        /// <summary>
        /// Goes through the setters, so an argument at or above float.MaxValue is dropped:
        /// new(1e39, 5) yields Unit null and ConvertedValue 5, which makes IsValidItem false and
        /// IsNonEmpty true.
        /// </summary>
        public ConversionChartTableItem(double? unit, double? convValue)
        {
            Unit = unit;
            ConvertedValue = convValue;
        }

        #region Properties

        private bool isSelected = false;

        public bool IsSelected
        {
            get
            {
                return this.isSelected;
            }

            set
            {
                SetProperty(ref this.isSelected, value);
            }
        }

        public bool IsValidItem
        {
            get
            {
                if (this.Unit != null)
                {
                    if (this.ConvertedValue != null)
                        return true;
                    return false;
                }
                else
                    return false;
            }
        }

        public bool IsNonEmpty
        {
            get
            {
                // With Unit null, the result depends only on ConvertedValue; with Unit set, the
                // row counts as non-empty regardless of ConvertedValue.
                if (this.Unit == null)
                    return (this.ConvertedValue != null);
                return true;
            }
        }

        private double? unit;
        public double? Unit
        {
            get
            {
                return this.unit;
            }
            set
            {
                // The lifted comparison is false for null and NaN, so assigning null, NaN or any
                // value of at least float.MaxValue leaves the stored value unchanged and raises
                // nothing.
                if (value < float.MaxValue)
                {     
                    SetProperty(ref this.unit, value);
                    // IsValidItem depends on both values, so it is re-announced whenever either
                    // one is stored.
                    RaisePropertyChanged(nameof(IsValidItem));
                }        
            }
        }
        private double? convertedValue;
        public double? ConvertedValue
        {
            get
            {
                return this.convertedValue;
            }
            set
            {
                if (value < float.MaxValue)
                {                
                    SetProperty(ref this.convertedValue, value);
                    RaisePropertyChanged(nameof(IsValidItem));
                }
            }
        }

        #endregion Properties

        #region EditableObject

        private ConversionChartTableItem backupCopy;
        private bool inEdit;

        public void BeginEdit()
        {
            if (!this.inEdit)
            {
                this.inEdit = true;
                // MemberwiseClone makes a shallow snapshot, and CancelEdit reads only its two
                // value fields; a BeginEdit during an edit keeps the first snapshot.
                this.backupCopy = this.MemberwiseClone() as ConversionChartTableItem;
            }
        }

        /// <summary>
        /// Restoring writes the backing fields directly, so a backed-up null value is restored too.
        /// </summary>
        public void CancelEdit()
        {
            if (this.inEdit)
            {
                this.inEdit = false;
                // Restoring the fields directly bypasses the float.MaxValue check, which is why
                // each dependent property is raised by hand afterwards.
                this.unit = this.backupCopy.unit;
                this.convertedValue = this.backupCopy.convertedValue;
                RaisePropertyChanged(nameof(this.Unit));
                RaisePropertyChanged(nameof(this.ConvertedValue));
                RaisePropertyChanged(nameof(this.IsValidItem));
            }
        }

        public void EndEdit()
        {
            if (this.inEdit)
            {
                this.inEdit = false;
                // Drops the snapshot and keeps the current values.
                this.backupCopy = null;
                RaisePropertyChanged(nameof(this.IsValidItem));
            }
        }

        #endregion EditableObject

        #region CSV

        /// <summary>
        /// Used by both FromCSVLine and ToCSVLine, so the two always agree on the field separator.
        /// </summary>
        private static char CSVSEPARATOR = ';';

        /// <summary>
        /// With two fields, they become Unit and ConvertedValue in order; with three, the first is
        /// skipped. Commas are turned into points first, so "1,5;20" gives 1.5 and 20, while
        /// "1.234,5" becomes "1.234.5" and fails. On a parse error, the error is logged and null is
        /// returned. Any other field count parses nothing and returns an item of (0, 0).
        /// </summary>
        public static ConversionChartTableItem FromCSVLine(string csvLine)
        {
            ConversionChartTableItem result = null;
            string[] pair = csvLine.Split(CSVSEPARATOR);
            double sensorValue = 0;
            double engineeringUnit = 0;
            try
            {
                if (pair.Length == 2)
                {
                    sensorValue = Double.Parse(pair[0].Replace(",", "."), CultureInfo.InvariantCulture);
                    engineeringUnit = Double.Parse(pair[1].Replace(",", "."), CultureInfo.InvariantCulture);
                }
                else if (pair.Length == 3)
                {
                    sensorValue = Double.Parse(pair[1].Replace(",", "."), CultureInfo.InvariantCulture);
                    engineeringUnit = Double.Parse(pair[2].Replace(",", "."), CultureInfo.InvariantCulture);
                }
                result = new ConversionChartTableItem(sensorValue, engineeringUnit);

            }
            catch (Exception ex)
            {
                HMI.Core.Logger.Error(ex.Message, ex);
            }
            return result;
        }

        public string ToCSVLine()
        {
            // Writes Unit then ConvertedValue with invariant formatting, so a point is used as the
            // decimal mark, and a null value becomes an empty field, e.g. "1.5;".
            return String.Format(CultureInfo.InvariantCulture, "{0}{1}{2}", this.Unit, CSVSEPARATOR, this.ConvertedValue);
        }

        #endregion CSV
    }
}
