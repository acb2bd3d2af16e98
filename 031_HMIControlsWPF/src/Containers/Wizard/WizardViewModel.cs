/*
 * Drives a step-by-step wizard over a linked list of step view models and exposes next, previous
 * and restart commands for binding. LoadSteps stores the list, selects the first step and creates
 * the commands. The CurrentStep setter uses those commands, so LoadSteps must run before any step
 * change, including after the parameterless constructor. Navigation asks the current step, then
 * the overridable OnBefore hooks, and skips steps whose IsStepVisibile is false. Button tooltips
 * come from an ITextTable set through InitializeLanguage and are reloaded on language change.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;

namespace HMI.Controls.WPF.Containers.Wizard
{
    public class WizardViewModel : NotificationObject, IWizardViewModel, IContainer
    {
        private static readonly String NextBtnTooltipKey = "HMI.Controls.WPF.Wizard.NextButtonTooltip";
        private static readonly String PreviousBtnTooltipKey = "HMI.Controls.WPF.Wizard.PreviousButtonTooltip";
        private static readonly String RestartBtnTooltipKey = "HMI.Controls.WPF.Wizard.RestartButtonTooltip";

        private String nextButtonTooltip;
        private String previousButtonTooltip;
        private String restartButtonTooltip;

        // Container information
        private IWizardStepViewModel currentStep;
        /// <summary>
        /// Node order defines step order. Find locates the current node by equality, so a step that
        /// appears twice always resolves to its first node.
        /// </summary>
        private LinkedList<IWizardStepViewModel> orderedSteps;

        // Commands
        private DelegateCommand moveNextCommand;
        private DelegateCommand movePreviousCommand;
        private DelegateCommand restartCommand;

        #region Ctors

        /// <summary>
        /// Leaves the list and commands null until LoadSteps is called.
        /// </summary>
        public WizardViewModel()
        {
        }

        public WizardViewModel(LinkedList<IWizardStepViewModel> orderedSteps)
        {
            // A null or empty list throws here rather than later inside First().
            if (orderedSteps == null || orderedSteps.Count == 0)
                throw new Exception("Please provide a list of ordered wizard steps containing at least one element.");

            this.LoadSteps(orderedSteps);
        }

        #endregion

        #region Properties

        public String NextButtonTooltip
        {
            get { return this.nextButtonTooltip; }
            set { this.SetProperty(ref this.nextButtonTooltip, value, "NextButtonTooltip"); }
        }
        public String PreviousButtonTooltip
        {
            get { return this.previousButtonTooltip; }
            set { this.SetProperty(ref this.previousButtonTooltip, value, "PreviousButtonTooltip"); }
        }

        public String RestartButtonTooltip
        {
            get { return this.restartButtonTooltip; }
            set { this.SetProperty(ref this.restartButtonTooltip, value, "RestartButtonTooltip"); }
        }
        
        public IWizardStepViewModel CurrentStep
        {
            get { return this.currentStep; }
            // Every assignment refreshes all three commands and raises both change notifications,
            // even when the same step is assigned again. OnActivate runs last, after bindings have
            // seen the new step.
            set
            {
                this.currentStep = value;
                this.moveNextCommand.RaiseCanExecuteChanged();
                this.movePreviousCommand.RaiseCanExecuteChanged();
                this.restartCommand.RaiseCanExecuteChanged();
                this.RaisePropertyChanged("CurrentStep");
                this.RaisePropertyChanged("CurrentStepIndex");
                this.currentStep?.OnActivate();
            }
        }

        public IEnumerable<IWizardStepViewModel> OrderedSteps { get { return this.orderedSteps; } }

        public Int32 StepsCount { get; private set; }

        /// <summary>
        /// One-based position. It is 0 when the current step is not in the list, since IndexOf
        /// returns -1. The list is copied on each read.
        /// </summary>
        public Int32 CurrentStepIndex { get { return this.orderedSteps.ToList().IndexOf(this.currentStep) + 1; } }

        public ICommand MoveNextCommand
        {
            get { return this.moveNextCommand; }
        }

        public ICommand MovePreviousCommand
        {
            get { return this.movePreviousCommand; }
        }

        public ICommand RestartCommand { get { return restartCommand; } }
        public ITextTable TextTable { get; private set; }

        #endregion

        #region Methods

        private void OnMoveNext(Object param)
        {
            // Order of checks: the step's own CanMoveNext, then that the step is in the list, then
            // the OnBeforeMoveNext hook. Any refusal leaves the current step unchanged.
            if (this.CurrentStep == null || !this.CurrentStep.CanMoveNext())
                return;

            LinkedListNode<IWizardStepViewModel> currentNode = this.orderedSteps.Find(this.CurrentStep);

            if (currentNode == null)
                return;

            if (!this.OnBeforeMoveNext())
                return;

            if (currentNode.Next != null)
            {
                // Hidden steps are skipped. For steps A, B (hidden), C, moving next from A lands
                // on C. If every later step is hidden, the current step stays.
                while(currentNode.Next != null && !currentNode.Next.Value.IsStepVisibile)
                {
                    currentNode = currentNode.Next;
                }
                if (currentNode.Next != null)
                    this.CurrentStep = currentNode.Next.Value;
            }
            else
            {
                // At the last node, moving next wraps back to the first step.
                this.OnRestart(param);
            }
        }

        private Boolean CanMoveNext(Object param)
        {
            // Disabled on the last step even though OnMoveNext would wrap from there. Assumes
            // CurrentStep is not null.
            return this.orderedSteps.Last() != this.CurrentStep && this.CurrentStep.CanMoveNext();
        }

        private void OnMovePrevious(Object param)
        {
            if (this.CurrentStep == null || !this.CurrentStep.CanMovePrevious())
                return;

            LinkedListNode<IWizardStepViewModel> currentNode = this.orderedSteps.Find(this.CurrentStep);

            if (currentNode == null)
                return;

            if (!this.OnBeforeMovePrevious())
                return;

            if (currentNode.Previous != null)
            {
                while (currentNode.Previous != null && !currentNode.Previous.Value.IsStepVisibile)
                {
                    currentNode = currentNode.Previous;
                }
                if (currentNode.Previous != null)
                    this.CurrentStep = currentNode.Previous.Value;
            }
        }

        private void OnRestart(Object param)
        {
            // Goes through the setter, so the first step gets OnActivate and the commands are
            // refreshed.
            this.CurrentStep = this.orderedSteps.First();
        }

        private Boolean CanMovePrevious(Object param)
        {
            return this.orderedSteps.First() != this.CurrentStep && this.CurrentStep.CanMovePrevious();
        }

        private void LoadTexts()
        {
            // With no text table these become null. With a table, a missing key yields the ""
            // default passed here.
            this.NextButtonTooltip = this.TextTable?.GetText(WizardViewModel.NextBtnTooltipKey, "");
            this.PreviousButtonTooltip = this.TextTable?.GetText(WizardViewModel.PreviousBtnTooltipKey, "");
            this.RestartButtonTooltip = this.TextTable?.GetText(WizardViewModel.RestartBtnTooltipKey, "");
        }

        #endregion

        #region Protected methods

        /// <summary>
        /// Override and return false to veto a move after the step has allowed it.
        /// </summary>
        protected virtual Boolean OnBeforeMoveNext()
        {
            return true;
        }

        protected virtual Boolean OnBeforeMovePrevious()
        {
            return true;
        }

        #endregion

        #region IWizardViewModel

        public void InitializeLanguage(ITextTable txtTable)
        {
            this.TextTable = txtTable;
            this.LoadTexts();
        }

        public virtual void OnLanguageChanged()
        {
            this.LoadTexts();
        }

        /// <summary>
        /// The field is assigned directly, bypassing the CurrentStep setter, so the first step's
        /// OnActivate is not called here and no change notification is raised. First() throws on an
        /// empty list. StepsCount includes hidden steps.
        /// </summary>
        public void LoadSteps(LinkedList<IWizardStepViewModel> orderedSteps)
        {
            this.orderedSteps = orderedSteps;
            this.currentStep = this.orderedSteps.First();
            this.StepsCount = orderedSteps.Count;

            this.moveNextCommand = new DelegateCommand(this.OnMoveNext, this.CanMoveNext);
            this.movePreviousCommand = new DelegateCommand(this.OnMovePrevious, this.CanMovePrevious);
            // Restart shares CanMovePrevious. It is enabled only off the first step, and only when
            // that step allows moving back.
            this.restartCommand = new DelegateCommand(this.OnRestart, this.CanMovePrevious);
        }

        #endregion

        /// <summary>
        /// Lets subclasses re-query the commands' enabled state when something the steps depend on
        /// changes outside navigation.
        /// </summary>
        protected virtual void Update()
        {
            this.moveNextCommand.RaiseCanExecuteChanged();
            this.movePreviousCommand.RaiseCanExecuteChanged();
            this.restartCommand.RaiseCanExecuteChanged();
        }
    }
}
