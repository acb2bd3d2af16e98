using System.Collections.Generic;

namespace ConversionPlugin.UI.WPF.ViewsModels
{
    /// <summary>
    /// A unit class as the unit selectors show it: translated name, its units and the one selected.
    /// </summary>
    public interface IMeasurementUnitClassViewModel
    {
        string Name { get; }

        List<IMeasurementUnitViewModel> Units { get; }

        IMeasurementUnitViewModel SelectedUnit { get; set; }

        void LanguageChanged();
    }
}
