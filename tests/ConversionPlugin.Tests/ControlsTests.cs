/*
 * Drives HmiParameterControl and HmiBitListboxParameterControl with a ValueArgument subclass and a
 * notifier that records the display value at each reported change, then checks the wizard's
 * tooltips and a text of the detached window against Rig's text table. The Control subclass adds
 * nothing but public entry points to the protected menu actions, so the tests can call them.
 */
using System.Collections.Generic;
using Common.Translation;
using HMI.Controls.WPF.Containers.ParametersControl.Controls;
using HMI.Controls.WPF.Containers.ParametersControl.Interfaces;
using HMI.Controls.WPF.Containers.Wizard;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Interfaces;
using Xunit;

namespace ConversionPlugin.Tests
{
    /// <summary>
    /// 031's parameter controls and wizard, as far as they run without WPF: the context menu's
    /// actions, the bit list and the texts of the wizard and of the detached window.
    /// </summary>
    public class ControlsTests
    {
        private class Argument : ValueArgument
        {
            /// <summary>
            /// Each argument here has Id "P1", shows its value unchanged as DisplayValue and is
            /// valid.
            /// </summary>
            public Argument(string value, ArgumentType type, IDictionary<string, KeyValuePair<string, string>> values = null)
                : base("P1", "P1", value)
            {
                this.DisplayValue = value;
                this.ArgumentType = type;
                this.ValuesDictionary = values;
                this.IsValid = true;
            }
        }

        private class Notifier : IHmiParameterChangedNotifier
        {
            public List<string> Changes = new List<string>();

            /// <summary>
            /// Records the control's display value at the moment each change is reported.
            /// </summary>
            public void ValueChanged(IHmiParameterControl param) => this.Changes.Add(param.DisplayValue);
        }

        /// <summary>
        /// The context menu's Default and Persistent entries run these actions.
        /// </summary>
        private class Control : HmiParameterControl
        {
            public Control(IArgument arg, Notifier notifier) : base(arg, Rig.Texts(), notifier)
            {
            }

            public void Default() => this.SetToDefaultAction(null);

            public void Persistent() => this.SetToDataSetAction(null);
        }

        [Fact]
        public void MenuActions_SetDefaultAndStoredValue_ReportingOnlyRealChanges()
        {
            var notifier = new Notifier();
            var control = new Control(new Argument("1", ArgumentType.Numeric) { DefaultValue = "5" }, notifier);

            // Setting DisplayValue directly is not reported; Default then reports "5", Persistent
            // reports the stored "1", and reloading from an argument with "7" reports nothing.
            control.DisplayValue = "1.0";
            control.Default();
            control.Persistent();
            control.FromIArgument(new Argument("7", ArgumentType.Numeric));

            Assert.Equal(ParameterType.Numeric, control.ParamType);
            Assert.Equal(new[] { "5", "1" }, notifier.Changes);
            Assert.Equal("7", control.DisplayValue);
        }

        [Fact]
        public void Reload_OfALockedArgument_TellsTheBindingsTheControlIsDisabled()
        {
            var control = new Control(new Argument("1", ArgumentType.Numeric), new Notifier());
            var changes = new List<string>();
            control.PropertyChanged += (sender, e) => changes.Add(e.PropertyName);

            // A locked argument disables the control and raises PropertyChanged for IsEnabled, so
            // bound views update.
            control.FromIArgument(new Argument("1", ArgumentType.Numeric) { IsLocked = true });

            Assert.False(control.IsEnabled);
            Assert.Contains(nameof(control.IsEnabled), changes);
        }

        [Fact]
        public void BitList_ChecksTheBitsOfTheValue_AndWritesTheCheckedOnes()
        {
            var notifier = new Notifier();
            var bits = new Dictionary<string, KeyValuePair<string, string>>
            {
                ["a"] = new KeyValuePair<string, string>("A", "0"),
                ["b"] = new KeyValuePair<string, string>("B", "1"),
                ["c"] = new KeyValuePair<string, string>("C", "2"),
            };
            // The dictionary values are bit positions: 5 is binary 101, so bits 0 and 2 start
            // checked.
            var control = new HmiBitListboxParameterControl(new Argument("5", ArgumentType.Listbox, bits), Rig.Texts(), notifier);

            Assert.Equal(new[] { true, false, true }, control.ListboxSourceData.ConvertAll(item => item.IsChecked));
            control.ListboxSourceData[0].IsChecked = false;
            control.ListboxSourceData[1].IsChecked = true;

            // Each checkbox toggle reports one change; unchecking bit 0 and checking bit 1 turns
            // 101 into 110, written as 6.
            Assert.Equal(2, notifier.Changes.Count);
            Assert.Equal("6", control.ToUpdateDtmArgument().Value);
        }

        /// <summary>
        /// The wizard's button tooltips and the detached window's captions (bound as TextTable[key])
        /// are texts of the plug-in.
        /// </summary>
        [Fact]
        public void WizardAndDetachedWindow_TakeTheirTextsFromThePlugin()
        {
            var wizard = new WizardViewModel();
            wizard.InitializeLanguage(Rig.Texts());

            // The tooltips and the reattach caption are looked up by key in Rig's text table.
            Assert.Equal(("Next step", "Previous step", "Start again"), (wizard.NextButtonTooltip, wizard.PreviousButtonTooltip, wizard.RestartButtonTooltip));
            Assert.Equal("Back into the main window", ((TextTable)Rig.Texts())["HMI.Controls.WPF.Wizard.ReattachTooltip"]);
        }
    }
}
