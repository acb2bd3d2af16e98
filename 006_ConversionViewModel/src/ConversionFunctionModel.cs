/*
 * Wraps a conversion function for display. It holds the function's localized name, looked up in
 * the text table by its conversion-info name key, and a unit-class model built from the same
 * function's unit class. LanguageChanged re-reads the name and then passes the change down to the
 * unit-class model.
 */
namespace Conversion.ViewModel
{
    using Contract;
    using HMI.Core.Infrastructure.Interfaces;

    public class ConversionFunctionModel
    {
        private ITextTable textTable;

        public string Name { get; set; }

        public IConversionFunction ConversionFunction { get; private set; }

        public MeasurementUnitClassModel UnitClassModel { get; private set; }

        public ConversionFunctionModel(IConversionFunction cti, ITextTable txtTable)
        {
            ConversionFunction = cti;
            textTable = txtTable;
            Name = textTable.GetText(ConversionFunction.ConversionInfo.Name,"");
            UnitClassModel = new MeasurementUnitClassModel(cti.UnitClass, textTable);
        }

        public void LanguageChanged()
        {
            Name = textTable.GetText(ConversionFunction.ConversionInfo.Name, "");
            UnitClassModel.LanguageChanged();
        }
    }
}
