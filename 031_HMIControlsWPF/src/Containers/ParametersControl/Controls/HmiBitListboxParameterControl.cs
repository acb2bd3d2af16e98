/*
 * Converts between a numeric parameter value and a list of checkbox items, where each item stands
 * for one bit index. FromIArgument runs the base load, then builds the items from the argument's
 * dictionary. Each item starts checked when its bit is set in the current Value. Checkbox changes
 * are forwarded to the change notifier unless notification is disabled. ToUpdateDtmArgument ORs
 * the bits of the checked items back into one number tagged with the parameter id.
 */
using HMI.Controls.WPF.Containers.ParametersControl.Interfaces;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;

namespace HMI.Controls.WPF.Containers.ParametersControl.Controls
{
    /// <summary>
    /// Represents a control for bits parameters.
    /// Bit value is represented as a listbox with checkboxes (each element of the list corresponds to a bit).
    /// Expects a Dictionary<string, KeyValuePair<string, string>> with format Dictionary<itemTag, pair<itemText, itemValue>>
    /// Example of generated value : if Item1 and Item3 are checked, the value would be 5 (= 1 + 4)
    /// </summary>
    public class HmiBitListboxParameterControl : HmiParameterControl
    {
        public HmiBitListboxParameterControl(IArgument arg, ITextTable textTable, IHmiParameterChangedNotifier paramChangedNotifier)
               : base(arg, textTable, paramChangedNotifier) { }


        #region Data Source

        public List<HmiBitListboxItemData> ListboxSourceData
        {
            get;
            set;
        }

        /// <summary>
        /// Replaces the list on each call, so items from an earlier load are dropped. Item text is
        /// looked up by the pair's Key, and the pair's Value is the bit index.
        /// </summary>
        public void LoadListboxDataSource(IDictionary<string, KeyValuePair<string, string>> source)
        {
            ListboxSourceData = new List<HmiBitListboxItemData>();
            foreach (string itemTag in source.Keys)
            {
                HmiBitListboxItemData newValue = new HmiBitListboxItemData(itemTag, TextTable.GetText(source[itemTag].Key, ""), source[itemTag].Value, IsItemChecked(Value, source[itemTag].Value));
                newValue.CheckBoxChangedEvent += new HmiBitListboxItemData.CheckBoxChangedDelegate(CheckBoxChangedHandler);
                ListboxSourceData.Add(newValue);
            }
            this.RaisePropertyChanged("ListboxSourceData");
        }

        private void CheckBoxChangedHandler(HmiBitListboxItemData e)
        {
            // Skips the notification when no notifier is set or notifications are suppressed.
            if (ValueChangedNotifier != null && DisableChangeNotification == false)
            {
                ValueChangedNotifier.ValueChanged(this);
            }
        }

        /// <summary>
        /// Example: a parameter value of "5" with item "2" gives 5 &amp; 4 = 4, so the item is
        /// checked. Item "1" gives 5 &amp; 2 = 0, so it is unchecked.
        /// </summary>
        private bool IsItemChecked(String paramValue, String itemValue)
        {
            int checks = 0; int shiftCount = 0;
            // A value that cannot be parsed as an int leaves the item unchecked.
            return int.TryParse(paramValue, out checks) && int.TryParse(itemValue, out shiftCount) && ((checks & (1 << shiftCount)) != 0);
        }
        #endregion

        #region Method
        public override void FromIArgument(IArgument arg)
        {
            base.FromIArgument(arg);
            // The base load runs first, so checked states come from the Value it leaves behind.
            LoadListboxDataSource(arg.ValuesDictionary);
        }
        public override IArgument ToUpdateDtmArgument()
        {
            // Example: checked items with bit indexes 0 and 2 give 1 | 4 = 5, which is sent as
            // "5".
            Int64 value = 0;
            foreach (var bitItem in ListboxSourceData)
            {
                if (bitItem.IsChecked)
                    value = value | (uint)(1 << bitItem.ValueInt);
            }
            return new ValueArgument(ParamId, "", value.ToString());
        }
        #endregion
    }
}
