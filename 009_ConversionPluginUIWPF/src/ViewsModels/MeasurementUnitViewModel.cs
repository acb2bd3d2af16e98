/*
 * Wraps a single measurement unit for display, exposing the unit and its name looked up in the
 * text table with the raw unit name as the default. LanguageChanged repeats the lookup, so
 * bindings receive the new text.
 */
using Components.Contract;
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;

namespace ConversionPlugin.UI.WPF.ViewsModels
{
    public class MeasurementUnitViewModel : NotificationObject, IMeasurementUnitViewModel
    {
        IMeasurementUnit unit;
        ITextTable textTable;
        string name;

        public MeasurementUnitViewModel(IMeasurementUnit unit, ITextTable textTable)
        {
            this.unit = unit;
            this.textTable = textTable;
            this.Name = this.textTable.GetText(unit.Name, unit.Name);
        }

        public string Name
        {
            get { return name; }
            set { this.SetProperty(ref this.name, value, "Name"); }
        }

        public IMeasurementUnit Unit
        {
            get { return unit; }
        }

        public void LanguageChanged()
        {
            this.Name = this.textTable.GetText(unit.Name, unit.Name);
        }
    }
}
