/*
 * Describes a wizard container: its ordered steps, the current step with its index and the step
 * count, plus next, previous and restart commands.
 */
using System.Collections.Generic;
using System.Windows.Input;

namespace HMI.Controls.WPF.Containers.Wizard {
  public interface IWizardViewModel : IContainer {
    IEnumerable<IWizardStepViewModel> OrderedSteps { get; }
    IWizardStepViewModel CurrentStep { get; }
    int StepsCount { get; }
    int CurrentStepIndex { get; }
    ICommand MoveNextCommand { get; }
    ICommand MovePreviousCommand { get; }
    ICommand RestartCommand { get; }
  }
}
