using Components.Contract;

namespace ConversionPlugin.UI.WPF.ViewsModels
{
    /// <summary>
    /// A unit with its translated name.
    /// </summary>
    public interface IMeasurementUnitViewModel
    {
        string Name { get; }

        IMeasurementUnit Unit { get; }

        void LanguageChanged();
    }
}
