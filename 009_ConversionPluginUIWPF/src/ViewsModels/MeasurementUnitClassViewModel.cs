/*
 * Wraps one measurement unit class for display. It exposes a localized name, a view model for each
 * unit and the currently selected unit, and refreshes all of these names when the language
 * changes.
 */
using Components.Contract;
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;
using System.Collections.Generic;
using System.Linq;

namespace ConversionPlugin.UI.WPF.ViewsModels
{
    public class MeasurementUnitClassViewModel : NotificationObject, IMeasurementUnitClassViewModel
    {
        IMeasurementUnitClass unitClass;
        ITextTable textTable;
        string name;
        IMeasurementUnitViewModel selectedUnit;

        public MeasurementUnitClassViewModel(IMeasurementUnitClass unitClass, ITextTable textTable)
        {
            this.unitClass = unitClass;
            this.textTable = textTable;
            this.Name = this.GetName();

            this.Units = new List<IMeasurementUnitViewModel>(unitClass.Units.Select(unit => new MeasurementUnitViewModel(unit, textTable)));
            // Defaults to the first unit; a class with no units leaves the selection null.
            this.SelectedUnit = Units.Count > 0 ? Units[0] : null;
        }

        public string Name
        {
            get { return name; }
            set { this.SetProperty(ref this.name, value, "Name"); }
        }

        public List<IMeasurementUnitViewModel> Units { get; private set; }

        public IMeasurementUnitViewModel SelectedUnit
        {
            get { return this.selectedUnit; }
            set { this.SetProperty(ref this.selectedUnit, value, "SelectedUnit"); }
        }

        public void LanguageChanged()
        {
            this.Name = this.GetName();
            this.Units.ForEach(unit => unit.LanguageChanged());
        }

        /// <summary>
        /// Looks the class name up with an empty default and falls back to the raw class name when
        /// the result is null or empty.
        /// </summary>
        private string GetName()
        {
            string ret = textTable.GetText(unitClass.Name, "");
            if (string.IsNullOrEmpty(ret))
                ret = unitClass.Name;
            return ret;
        }
    }
}
