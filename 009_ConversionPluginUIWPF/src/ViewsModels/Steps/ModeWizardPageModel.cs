using System.Windows.Controls;
using ConversionPlugin.Business;

namespace ConversionPlugin.UI.WPF.ViewsModels.Steps
{
    /// <summary>
    /// First page: a dry calibration edits the table, a wet one adds points from the live sensor
    /// value.
    /// </summary>
    public class ModeWizardPageModel : WizardPageModel
    {
        private bool isWetModeSelected;

        public ModeWizardPageModel(UserControl content, IBusiness business, MeasurementUnitClassesViewModel sensorUnitClasses, MeasurementUnitClassesViewModel outputUnitClasses)
            : base(content, business, sensorUnitClasses, outputUnitClasses)
        {
        }

        public bool IsWetModeSelected
        {
            get { return this.isWetModeSelected; }
            set { this.SetProperty(ref this.isWetModeSelected, value); }
        }
    }
}
