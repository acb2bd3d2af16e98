/*
 * Wraps any supplied UserControl as a wizard step that is always visible and never blocks moving
 * forward or back.
 */
using HMI.Controls.WPF.Containers.Wizard;
using System.Windows.Controls;

namespace Config.UI.WPF.ViewModels.Steps
{
    public class IntroViewModel : IWizardStepViewModel
    {
        public IntroViewModel(UserControl content) {
            Content = content;
            // Setting the control's DataContext to this step makes its bindings resolve against
            // this view model.
            Content.DataContext = this;
        }

        public UserControl Content { get; private set; }

        public bool IsStepVisibile {
            get {
                return true;
            }
        }

        public bool CanMoveNext() {
            return true;
        }

        public bool CanMovePrevious() {
            return true;
        }

        public void OnActivate() {
        }
    }
}
