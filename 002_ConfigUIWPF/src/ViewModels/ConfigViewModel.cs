/*
 * Passes the ordered wizard steps unchanged to WizardViewModel, adding no behaviour of its own.
 */
using HMI.Controls.WPF.Containers.Wizard;
using System.Collections.Generic;

namespace Config.UI.WPF.ViewModels
{
    public class ConfigViewModel : WizardViewModel
    {
        public ConfigViewModel(LinkedList<IWizardStepViewModel> orderedSteps) : base(orderedSteps)
        {
        }
    }
}
