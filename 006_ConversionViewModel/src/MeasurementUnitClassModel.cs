/*
 * Builds one unit model for each unit of a measurement unit class. All of them share the given
 * text table, and language changes are forwarded to each of them.
 */
namespace Conversion.ViewModel
{
    using Components.Contract;
    using HMI.Core.Infrastructure.Interfaces;
    using System.Collections.Generic;
    using System.Linq;

    public class MeasurementUnitClassModel
    {
        private ITextTable textTable;

        public IMeasurementUnitClass UnitClass { get; private set; }

        public List<MeasurementUnitModel> UnitsModel { get; private set; }

        public MeasurementUnitClassModel(IMeasurementUnitClass unitCls, ITextTable txtTable)
        {
            UnitClass = unitCls;
            textTable = txtTable;
            // The class's units are read once, here, so the list holds a model for each unit the
            // class had at construction time.
            UnitsModel = new List<MeasurementUnitModel>(UnitClass.Units.Select(u => new MeasurementUnitModel(u, textTable)));
        }

        public void LanguageChanged()
        {
            UnitsModel?.ForEach(m => m.LanguageChanged());
        }
    }
}
