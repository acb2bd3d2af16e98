/*
 * Gives one measurement unit a display name, looked up in the text table by the unit's name key
 * and refreshed when the language changes.
 */
namespace Conversion.ViewModel
{
    using Components.Contract;
    using HMI.Core.Infrastructure.Interfaces;
    using HMI.UI.Utils;

    public class MeasurementUnitModel : NotificationObject
    {
        private ITextTable textTable;

        private string name;

        public MeasurementUnitModel(IMeasurementUnit unit, ITextTable txt)
        {
            MeasurementUnit = unit;
            textTable = txt;
            Name = textTable.GetText(MeasurementUnit.Name,"");
        }

        public IMeasurementUnit MeasurementUnit { get; set; }

        /// <summary>
        /// Goes through the base class's SetProperty, so a refresh from LanguageChanged takes the
        /// same path as the first assignment.
        /// </summary>
        public string Name { get => name; set => SetProperty(ref name, value); }

        public void LanguageChanged()
        {
            // Uses the same key as the constructor, so a language switch changes only the text,
            // not which entry is read.
            Name = textTable.GetText(MeasurementUnit.Name, "");
        }
    }
}
