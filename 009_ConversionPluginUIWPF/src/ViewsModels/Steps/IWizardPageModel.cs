using HMI.Controls.WPF.Containers.Wizard;

namespace ConversionPlugin.UI.WPF.ViewsModels.Steps
{
    /// <summary>
    /// A page of the conversion wizard; OnEnter is called before the wizard moves on to it.
    /// </summary>
    public interface IWizardPageModel : IWizardStepViewModel
    {
        void OnEnter();
    }
}
