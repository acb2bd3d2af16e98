/*
 * Describes one wizard step: its shown content, navigation checks, visibility and an activation
 * hook.
 */
using System.Windows.Controls;

namespace HMI.Controls.WPF.Containers.Wizard {
  public interface IWizardStepViewModel {
    UserControl Content { get; }
    bool CanMoveNext();
    bool CanMovePrevious();
    bool IsStepVisibile { get; }
    void OnActivate();
  }
}
