/*
 * Exposes one data-model parameter as a bindable item for a parameter editor: FromIArgument copies
 * an IArgument into observable properties and works out the icon state and out-of-range flag.
 * Edits to DisplayValue are reported to an optional IHmiParameterChangedNotifier, but only while
 * DisableChangeNotification is false, which it is not during construction or inside FromIArgument.
 * DataSetValue keeps the value as first loaded so the context menu can return to it. The context
 * menu is rebuilt on every read from localized prefixes and virtual hooks, which derived controls
 * override to supply ranges and min or max values. ListItemData gives list and combo items
 * identity by Id.
 */
using HMI.Core;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;
using System;
using System.Collections.Generic;
using System.Windows.Input;
using HMI.Controls.WPF.Containers.ParametersControl.Interfaces;

namespace HMI.Controls.WPF.Containers.ParametersControl.Controls
{
    public class HmiParameterControl : NotificationObject, IHmiParameterControl
    {
        /// <summary>
        /// The argument last loaded by FromIArgument; LanguageHasChanged rereads label and comment
        /// from it.
        /// </summary>
        private IArgument argument;
        
        #region Context menu text

        /// <summary>
        /// Localized prefixes for the context menu entries, loaded from the text table in the
        /// argument constructor and again in LanguageHasChanged; the label constructor leaves them
        /// unset.
        /// </summary>
        private string ContextMenuHelp;
        private string ContextMenuDefault;
        private string ContextMenuPersistent;
        private string ContextMenuMinValue;
        private string ContextMenuMaxValue;

        #endregion

        #region Ctors 

        /// <summary>
        /// Both public constructors chain here, so notifications stay off until they have finished
        /// setting initial values.
        /// </summary>
        private HmiParameterControl()
        {
            DisableChangeNotification = true;
        }

        public HmiParameterControl(IArgument arg, ITextTable txtTable, IHmiParameterChangedNotifier paramChangedNotifier = null) : this()
        {
            TextTable = txtTable;
            // Cleared before FromIArgument runs, so the min and max menu entries are absent unless
            // a derived class turns them on.
            HasMinValue = false;
            HasMaxValue = false;
            FromIArgument(arg);

            // After FromIArgument() the DisplayValue is set, so the same value is saved in DataSetValue
            ValueChangedNotifier = paramChangedNotifier;
            DataSetValue = DisplayValue;

            // Only from here on can DisplayValue edits reach the notifier.
            DisableChangeNotification = false;

            // Context Menu affects
            ContextMenuHelp = TextTable.GetText("ParCntMnHelp", "");
            ContextMenuDefault = TextTable.GetText("ParCntMnDefault", "");
            ContextMenuPersistent = TextTable.GetText("ParCntMnPersistent", "");
            ContextMenuMinValue = TextTable.GetText("ParCntMnMin", "");
            ContextMenuMaxValue = TextTable.GetText("ParCntMnMax", "");

        }

        /// <summary>
        /// Variant without argument, text table or notifier, so edits raise property changes but
        /// never reach a listener.
        /// </summary>
        public HmiParameterControl(string label, string value = null, string dispValue = null, string unit = null) : this()
        {
            LabelText = label;
            Value = value;
            DisplayValue = dispValue;
            DataSetValue = DisplayValue;
            Units = unit;
            DisableChangeNotification = false;
        }

        /// <summary>
        /// Notify the listener about parameter value has changed (only if notification is not disabled)
        /// </summary>
        protected void NotifyValueChanged()
        {
            if (ValueChangedNotifier != null && !DisableChangeNotification)
            {
                ValueChangedNotifier.ValueChanged(this);
            }
        }
        #endregion

        #region General item
     
        /// <summary>
        /// Runs with notifications off and turns them back on at the end, so loading an argument
        /// never reports a value change, even when called again after construction.
        /// </summary>
        public virtual void FromIArgument(IArgument arg)
        {
            argument = arg;
            DisableChangeNotification = true;
            this.ParamId = arg.Id;
            this.LabelText = arg.Label;
            this.Value = arg.Value;
            this.Units = arg.Unit;
            this.IsVisible = arg.IsVisible;
            // ParamType is set before DisplayValue so the numeric comparison in ValueHasChanged
            // already applies to the loaded value.
            this.ParamType = IArgumetTypeToHmiArgumentType(arg.ArgumentType);
            this.IsModified = arg.IsModified;
            this.IsValid = arg.IsValid;
            this.ToolTip = arg.Comment;
            this.DisplayValue = arg.DisplayValue;
            this.IsEnabled = !arg.IsLocked;
            this.DefaultValue = arg.DefaultValue;
            this.Range = arg.Range;
            // BuildRange returns null unless a derived class overrides it, which keeps
            // IsOutOfRange false.
            this.ParamRange = BuildRange(this.Range);
            // Invalid takes precedence over modified. IsOutOfRange is true only when a range
            // exists and rejects the value: with no range the comparison is null == false, which
            // is false.
            if (!this.IsValid)
            {
                this.IconState = ParameterIconState.Invalid;
                this.IsOutOfRange = ParamRange?.IsInRange(DisplayValue) == false;
            }
            else if (this.IsModified)
            {
                this.IconState = ParameterIconState.Changed;
                this.IsOutOfRange = false;
            }
            else
            {
                this.IconState = ParameterIconState.None;
                this.IsOutOfRange = false;
            }
            DisableChangeNotification = false;
        }

        protected bool DisableChangeNotification { get; set; }

        protected ITextTable TextTable { get; private set; }

        protected IHmiParameterChangedNotifier ValueChangedNotifier { get; private set; }

        public ParameterIconState IconState
        {
            get => iconState;
            set
            {
                if (value != iconState)
                {
                    iconState = value; RaisePropertyChanged(nameof(IconState));
                }
            }
        }
        private ParameterIconState iconState = ParameterIconState.None;

        public string LabelText
        {
            get => label;
            set
            {
                if (value != label)
                {
                    label = value; RaisePropertyChanged(nameof(LabelText));
                }
            }
        }
        private string label;

        public string ParamId { get; set; }

        public ParameterType ParamType { get; set; }

        public string ToolTip
        {
            get { return tooltip; }
            set { SetProperty(ref tooltip, value); }
        }
        private string tooltip;

        public string Units
        {
            get => units;
            set
            {
                if (value != units)
                {
                    units = value; RaisePropertyChanged(nameof(Units));
                }
            }
        }
        private string units;

        public string Value { get; set; }

        public bool IsVisible
        {
            get => isVisible;
            set
            {
                if (value != isVisible)
                {
                    isVisible = value; RaisePropertyChanged(nameof(IsVisible));
                }
            }
        }
        private bool isVisible;

        /// <summary>
        /// A value equal by ValueHasChanged raises nothing; otherwise a property change is raised
        /// and, unless notifications are off, the notifier is told.
        /// </summary>
        public string DisplayValue
        {
            get => displayValue;
            set
            {
                if (ValueHasChanged(value, displayValue))
                {
                    displayValue = value;
                    RaisePropertyChanged(nameof(DisplayValue));

                    if (!DisableChangeNotification)
                    {
                        NotifyValueChanged();
                    }
                }
            }
        }
        private string displayValue;

        /// <summary>
        /// For numeric parameters where both strings parse as double, compares the numbers, so
        /// "1.0" replacing "1" is no change; parsing uses the current culture. Anything else falls
        /// back to ordinal string comparison, including null against text.
        /// </summary>
        private bool ValueHasChanged(string value, string displayValue)
        {
            if (ParamType == ParameterType.Numeric && double.TryParse(value, out double val) && double.TryParse(displayValue, out double dispVal))
            {
                return val != dispVal;
            }
            return value != displayValue;
        }

        /// <summary>
        /// Maps each listed argument type to the same-named parameter type; any other type becomes
        /// None.
        /// </summary>
        private static ParameterType IArgumetTypeToHmiArgumentType(ArgumentType argType)
        {
            if (argType == ArgumentType.Textbox)
                return ParameterType.Textbox;
            if (argType == ArgumentType.Numeric)
                return ParameterType.Numeric;
            if (argType == ArgumentType.Listbox)
                return ParameterType.Listbox;
            if (argType == ArgumentType.Combobox)
                return ParameterType.Combobox;
            if (argType == ArgumentType.Separator)
                return ParameterType.Separator;
            return ParameterType.None;
        }
        #endregion

        #region Context menu helper items

        /// <summary>
        /// The value loaded from the DataSet
        /// </summary>
        public string DataSetValue { get; set; }

        /// <summary>
        /// The value from the datamodel setted as default
        /// </summary>
        public string DefaultValue { get; set; }

        /// <summary>
        /// Property for the warning icon indicating that the parameter value is out of range.
        /// If the parameter control displays argument with invalid range or its value is invalid for another reason, the this property will be false.
        /// As example: field for min. cabin velocity can contain words or names which is in range, but for out of range check and drawing this icon it has to be false.
        /// </summary>
        public bool IsOutOfRange
        {
            get => isOutOfRange;
            set => SetProperty(ref isOutOfRange, value);
        }
        private bool isOutOfRange;

        public bool IsValid { get; set; }

        public bool IsModified { get; set; }
        #endregion 

        #region IMPLEMENTATION OF IPARAMETER CONTROL

        public string HelpId { get; set; }

        private bool isEnabled;
        public bool IsEnabled
        {
            get => isEnabled;
            // Raises a change notification when the value differs, so bindings follow the lock
            // state.
            set => SetProperty(ref isEnabled, value);
        }

        public bool IsHelpToolTipOpen
        {
            get => isHelpToolTipOpen;
            set
            {
                if (value != isHelpToolTipOpen)
                {
                    isHelpToolTipOpen = value; RaisePropertyChanged(nameof(IsHelpToolTipOpen));
                }
            }
        }
        private bool isHelpToolTipOpen;

        protected bool HasMinValue { get; set; }

        protected bool HasMaxValue { get; set; }

        /// <summary>
        /// Builds the argument sent back from ParamId, the edited DisplayValue and Units; the
        /// second constructor argument is passed empty.
        /// </summary>
        public virtual IArgument ToUpdateDtmArgument()
        {
            ValueArgument res = new ValueArgument(ParamId, "", DisplayValue);
            res.Unit = Units;
            return res;
        }

        public IList<IHmiParameterControlContextMenuItem> ContextMenuSource
        {
            // The items are rebuilt according to the current state of the parameter control
            get => BuildContextMenu();
        }
        
        public string Range { get; set; }
        
        public IParamRange ParamRange { get; set; }
        
        #endregion IMPLEMENTATION OF IPARAMETER CONTROL

        #region Context menu actions

        /// <summary>
        /// The flag is only ever set to true in this class.
        /// </summary>
        public void OpenHelpAction(object o)
        {
            IsHelpToolTipOpen = true;
        }
        /// <summary>
        /// The context-menu actions assign DisplayValue, so each goes through change detection and
        /// notifies the listener like a user edit.
        /// </summary>
        protected virtual void SetToDataSetAction(object o)
        {
            DisplayValue = DataSetValue;
        }
        protected virtual void SetToDefaultAction(object o)
        {
            DisplayValue = DefaultValue;
        }
        protected virtual string GetTextForContextMenu_DefaultItem()
        {
            return DefaultValue;
        }

        protected virtual void SetToMinValueAction(object o)
        {
            DisplayValue = GetMinValue();
        }

        protected virtual void SetToMaxValueAction(object o)
        { 
            DisplayValue = GetMaxValue();
        }
        /// <summary>
        /// The base versions return an empty string, so without overrides the min and max actions
        /// clear DisplayValue; those entries appear only when HasMinValue or HasMaxValue is set.
        /// </summary>
        protected virtual string GetMinValue()
        {
            return string.Empty;
        }
        protected virtual string GetMaxValue()
        {
            return string.Empty;
        }

        protected virtual string GetTextForContextMenu_DataSetItem()
        {
            return DataSetValue;
        }

        /// <summary>
        /// Help (F1), default (F2) and persistent entries are always present; each label is its
        /// localized prefix followed by the value it would apply, e.g. prefix "Default: " and
        /// DefaultValue "5" give "Default: 5".
        /// </summary>
        protected virtual List<IHmiParameterControlContextMenuItem> BuildContextMenu()
        {
            List<IHmiParameterControlContextMenuItem> tempContextMenuSource = new List<IHmiParameterControlContextMenuItem>();
            tempContextMenuSource.Add(new ContextMenuAction(ContextMenuHelp, OpenHelpAction, null, Key.F1)); //Context Help

            tempContextMenuSource.Add(new ContextMenuAction(ContextMenuDefault + GetTextForContextMenu_DefaultItem(), SetToDefaultAction, null, Key.F2)); //Context Default

            tempContextMenuSource.Add(new ContextMenuAction(ContextMenuPersistent + GetTextForContextMenu_DataSetItem(), SetToDataSetAction, null, Key.None)); //Context Persistend

            if (HasMinValue)
            {
                tempContextMenuSource.Add(new ContextMenuAction(ContextMenuMinValue + GetMinValue(), SetToMinValueAction, null, Key.None));
            }
            if (HasMaxValue)
            {
                tempContextMenuSource.Add(new ContextMenuAction(ContextMenuMaxValue + GetMaxValue(), SetToMaxValueAction, null, Key.None));
            }
            return tempContextMenuSource;
        }
        #endregion
        /// <summary>
        /// Matches on Id alone; a null argument never matches.
        /// </summary>
        public virtual bool IsDataModelParameter(IArgument param)
        {
            bool isMatched = false;
            if (param != null && param.Id == this.ParamId)
            {
                isMatched = true;
            }
            return isMatched;
        }

        /// <summary>
        /// IconState is raised without changing so its bindings re-evaluate. New prefixes show on
        /// the next ContextMenuSource read, since that list is rebuilt each time.
        /// </summary>
        public void LanguageHasChanged()
        {
            RaisePropertyChanged(nameof(IconState));
            if (argument != null)
            {
                LabelText = argument.Label;
                ToolTip = argument.Comment;
            }

            if (TextTable != null)
            {
                ContextMenuHelp = TextTable.GetText("ParCntMnHelp", "");
                ContextMenuDefault = TextTable.GetText("ParCntMnDefault", "");
                ContextMenuPersistent = TextTable.GetText("ParCntMnPersistent", "");
                ContextMenuMinValue = TextTable.GetText("ParCntMnMin", "");
                ContextMenuMaxValue = TextTable.GetText("ParCntMnMax", "");
            }
        }

        /// <summary>
        /// Empty hooks for derived controls: the base class updates no argument, checks no input
        /// and builds no range.
        /// </summary>
        public virtual void UpdateArgument(IArgument arg)
        {
        }
        public virtual void CheckInput(object o)
        {

        }
        public virtual IParamRange BuildRange(string range)
        {
            return null;
        }
    }

    /// <summary>
    /// Abstract class that should be derived by types that somehow extends functionallity of combobox and listbox items type
    /// Features: overrides default ToString and Equals on same object types for comparing values in lists
    /// </summary>
    public abstract class ListItemData : NotificationObject
    {
        #region id property

        private string id;

        public string Id
        {
            get => id;
            // Skips SetProperty when the id is unchanged.
            set { if (value != id) SetProperty(ref id, value); }
        }

        #endregion id property

        #region Name property 

        private string name;

        public string Name
        {
            get => name;
            set { SetProperty(ref name, value); }
        }

        #endregion Name property 

        #region Value property 

        // Maybe this is not the right property for this class but,
        // beeing of string type, it can be in abstract class, and still serve its purpose
        private string val;

        public string Value
        {
            get => val;
            // Also keeps ValueInt in step: text that is not an integer, or null, sets it to 0, and
            // a ValueInt change notification is raised on every set.
            set { SetProperty(ref val, value); int.TryParse(val, out valInt); RaisePropertyChanged(nameof(ValueInt)); }
        }

        /// <summary>
        /// Public backing field for ValueInt, written through the Value setter.
        /// </summary>
        public int valInt = 0;
        public int ValueInt { get => valInt; }
        #endregion

        public ListItemData()
        {
        }

        public ListItemData(string id, string name, string value)
        {
            Id = id;
            Name = name;
            Value = value;
        }

        /// <summary>
        /// Name is what WPF shows for the item when a list or combo box displays it without a
        /// template.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }

        /// <summary>
        /// Two items are equal when both are ListItemData with the same Id, whatever their Name or
        /// Value; GetHashCode also uses Id alone, so the two agree.
        /// </summary>
        public override bool Equals(object obj)
        {
            
            if (obj is ListItemData)
            {
                ListItemData li = obj as ListItemData;
                
                if (li.Id != Id) { return false; };

                return true;
            } 
            return false;
        }
        public override int GetHashCode()
        {
            return Id.GetHashCode();   
        }
    }
}
