/*
 * Holds the unit class view models for one kind of value, sensor or output, together with the
 * selected class, and locates a unit by its value across all classes. Select changes the
 * selection, while Find only reports the match.
 */
using Components.Contract;
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;
using System.Collections.Generic;
using System.Linq;

namespace ConversionPlugin.UI.WPF.ViewsModels
{
    public class MeasurementUnitClassesViewModel : NotificationObject
    {
        IMeasurementUnitClassViewModel selectedUnitClass;

        public MeasurementUnitClassesViewModel(IEnumerable<IMeasurementUnitClass> unitClasses, ITextTable textTable)
        {
            this.UnitClasses = new List<IMeasurementUnitClassViewModel>(unitClasses.Select(unitClass => new MeasurementUnitClassViewModel(unitClass, textTable)));
            // An empty input leaves no class selected.
            this.SelectedUnitClass = this.UnitClasses.Count > 0 ? UnitClasses[0] : null;
        }

        public List<IMeasurementUnitClassViewModel> UnitClasses { get; set; }

        public IMeasurementUnitClassViewModel SelectedUnitClass
        {
            get { return selectedUnitClass; }
            set { this.SetProperty(ref this.selectedUnitClass, value, "SelectedUnitClass"); }
        }

        /// <summary>
        /// Searches classes in list order and stops at the first unit whose Unit.Value equals the
        /// string; if two classes both hold a unit with value X, the first listed class wins. On a
        /// match it selects that class and then that unit within it. On a miss it returns false and
        /// the current selection is left untouched.
        /// </summary>
        public bool Select(string unitValue)
        {
            foreach (IMeasurementUnitClassViewModel unitClass in this.UnitClasses)
            {
                IMeasurementUnitViewModel unit = unitClass.Units.FirstOrDefault(currentUnit => currentUnit.Unit.Value == unitValue);
                if (unit != null)
                {
                    this.SelectedUnitClass = unitClass;
                    this.SelectedUnitClass.SelectedUnit = unit;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Uses the same first-match search as Select but changes no selection; on a miss both
        /// outputs are set to null and false is returned.
        /// </summary>
        public bool Find(string unitValue, out IMeasurementUnitClassViewModel unitClass, out IMeasurementUnitViewModel unit)
        {
            foreach (IMeasurementUnitClassViewModel currentUnitClass in this.UnitClasses)
            {
                IMeasurementUnitViewModel currentUnit = currentUnitClass.Units.FirstOrDefault(u => u.Unit.Value == unitValue);
                if (currentUnit != null)
                {
                    unitClass = currentUnitClass;
                    unit = currentUnit;
                    return true;
                }
            }
            unitClass = null;
            unit = null;
            return false;
        }

        /// <summary>
        /// Each class refreshes its own name and the names of its units.
        /// </summary>
        public void LanguageChanged()
        {
            UnitClasses.ForEach(unitClass => unitClass.LanguageChanged());
        }
    }
}
