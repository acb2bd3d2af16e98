/*
 * Holds the state of one notification view and decides what it shows and when it hides. ViewType
 * drives visibility: Timeout starts a DispatcherTimer, YesNo and YesNoCancel show buttons, and
 * Hidden shows nothing. Every ViewType change is written back to the owning placeholder and
 * re-announced for each derived flag. A Yes, No or Cancel command hides the view and then calls
 * ClosedAction with the matching eHideState, and so does the timer tick with Timeout.
 * ButtonClickCommand hides a Timeout view without calling ClosedAction.
 */
using HMI.UI.Utils;
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;

namespace HMI.Controls.WPF.Containers.NotificationContainer
{
    public class NotificationContainerViewModel : NotificationObject
    {
        /// <summary>
        /// The placeholder that created this view model; the ViewType setter writes into it, so it
        /// must not be null.
        /// </summary>
        private NotificationContainerPlaceholder containerPlaceholder;
        private eMessageType messageType = eMessageType.None;
        private eViewType viewType = eViewType.Hidden;
        private string textMessage;
        private string titleMessage;
        /// <summary>
        /// Created in the constructor; StopNotification detaches its Tick handler for good.
        /// </summary>
        private DispatcherTimer hideNotificationTimer;
        /// <summary>
        /// uint.MaxValue means no automatic hide; neither ViewType nor the seconds setter starts
        /// the timer while it holds that value.
        /// </summary>
        private uint secondsToHideNotificationView = uint.MaxValue;

        public NotificationContainerViewModel(NotificationContainerPlaceholder placeholder)
        {
            containerPlaceholder = placeholder;
            hideNotificationTimer = new DispatcherTimer();
            hideNotificationTimer.Tick += HideNotificationTimer_Tick;
        }

        public Action<HideStateArgument> ClosedAction { get; set; }
        public eMessageType MessageType
        {
            get { return messageType; }
            set 
            { 
                // The four icon flags derive from MessageType, so each is announced after the
                // change.
                SetProperty(ref messageType, value);
                RaisePropertyChanged("IsIconInformationVisible");
                RaisePropertyChanged("IsIconQuestionVisible");
                RaisePropertyChanged("IsIconWarningVisible");
                RaisePropertyChanged("IsIconErrorVisible");
            }
        }
        public eViewType ViewType
        {
            get { return viewType; }
            set 
            { 
                SetProperty(ref viewType, value);
                // Example: with 5 seconds set, switching to Timeout stops and restarts the timer,
                // so the view hides 5 s later even if a countdown was already running.
                if (IsTimoutView)
                {
                    if (IsViewVisible && SecondsToHideNotificationView != uint.MaxValue)
                    {
                        hideNotificationTimer?.Stop();
                        hideNotificationTimer?.Start();
                    }
                }
                else
                {
                    // A YesNo or YesNoCancel view stays until a button is pressed, so a running
                    // countdown is stopped. Switching to Hidden leaves the timer running, and its
                    // tick then does nothing.
                    if (IsViewVisible)
                    {
                        hideNotificationTimer?.Stop();
                    }
                }

                // Keeps the placeholder's two-way ViewType in step when the change starts here, as
                // it does from the timer or a button.
                containerPlaceholder.ViewType = value;

                // All derived flags are announced even when the value did not change.
                RaisePropertyChanged("IsCancelButtonVisible");
                RaisePropertyChanged("IsYesButtonVisible");
                RaisePropertyChanged("IsNoButtonVisible");
                RaisePropertyChanged("IsTimoutView");
                RaisePropertyChanged("IsViewVisible");
                RaisePropertyChanged("ShowView");
                RaisePropertyChanged("IsIconInformationVisible");
                RaisePropertyChanged("IsIconQuestionVisible");
                RaisePropertyChanged("IsIconWarningVisible");
                RaisePropertyChanged("IsIconErrorVisible");
            }
        }

        public FrameworkElement Content { get; set; }

        public uint SecondsToHideNotificationView 
        { 
            get => secondsToHideNotificationView;
            set
            {
                SetProperty(ref secondsToHideNotificationView, value);
                // The timer is stopped first so a new interval starts a fresh countdown. It is
                // then started whatever the ViewType, and the tick handler checks the view type
                // when it fires.
                hideNotificationTimer.Stop();

                if (secondsToHideNotificationView != uint.MaxValue)
                {
                    hideNotificationTimer.Interval = TimeSpan.FromSeconds(secondsToHideNotificationView);
                    hideNotificationTimer.Start();
                }
            }
        }

        /// <summary>
        /// Timeout, YesNo and YesNoCancel count as visible; only Hidden does not. ShowView exposes
        /// this to bindings.
        /// </summary>
        private bool IsViewVisible
        {
            get
            {
                if (ViewType == eViewType.Timeout ||
                    ViewType == eViewType.YesNo ||
                    ViewType == eViewType.YesNoCancel)
                {
                    return true;
                }
                return false;
            }
        }

        public bool IsTimoutView
        {
            get
            {
                if (ViewType == eViewType.Timeout)
                {
                    return true;
                }
                return false;
            }
        }

        private void HideNotificationTimer_Tick(object sender, EventArgs e)
        {
            // Stopping first makes the timer fire once per start.
            hideNotificationTimer.Stop();
            // A tick that arrives after the view left Timeout, for example from a timer started by
            // the seconds setter, changes nothing.
            if (IsTimoutView)
            {
                ViewType = eViewType.Hidden;
                ClosedAction?.Invoke(new HideStateArgument(eHideState.Timeout));
            }
        }

        public string TextMessage
        {
            get => textMessage;
            set => SetProperty(ref textMessage, value);
        }

        public string TitleMessage
        {
            get => titleMessage;
            set => SetProperty(ref titleMessage, value);
        }

        public bool ShowView
        {
            get
            {
                return IsViewVisible;
            }
        }
        

        private void ButtonCommandYes(object o)
        {
            // The view is hidden before ClosedAction runs, so the handler already sees ViewType as
            // Hidden on both the view model and the placeholder.
            ViewType = eViewType.Hidden;
            ClosedAction?.Invoke(new HideStateArgument(eHideState.Yes));
        }

        private void ButtonCommandNo(object o)
        {
            ViewType = eViewType.Hidden;
            ClosedAction?.Invoke(new HideStateArgument(eHideState.No));
        }

        private void ButtonCommandCancel(object o)
        {
            ViewType = eViewType.Hidden;
            ClosedAction?.Invoke(new HideStateArgument(eHideState.Cancel));
        }

        /// <summary>
        /// Stops the timer and unhooks its handler; nothing in this class hooks it again, so
        /// automatic hiding ends for this instance.
        /// </summary>
        public void StopNotification()
        {
            if (hideNotificationTimer != null)
            {
                hideNotificationTimer.Stop();
                hideNotificationTimer.Tick -= HideNotificationTimer_Tick;
            }                
        }

        private ICommand buttonClickCommand;
        /// <summary>
        /// Bound to the view's NotificationCommandClick: a click on a button ends a timeout view.
        /// </summary>
        public ICommand ButtonClickCommand
        {
            get
            {
                if (buttonClickCommand == null)
                {
                    // Unlike the Yes, No and Cancel commands, this does not call ClosedAction, and
                    // it leaves YesNo and YesNoCancel views as they are.
                    buttonClickCommand = new DelegateCommand(o => HideTimeoutView());
                }
                return buttonClickCommand;
            }
        }

        /// <summary>
        /// Created on the first read of CommandYes and then reused; the No and Cancel commands
        /// follow the same pattern.
        /// </summary>
        public ICommand commandYes;
        public ICommand CommandYes
        {
            get
            {
                if (commandYes == null)
                {
                    commandYes = new DelegateCommand(ButtonCommandYes);
                }
                return commandYes;
            }
        }

        public ICommand commandNo;
        public ICommand CommandNo 
        {
            get 
            {
                if (commandNo == null)
                {
                    commandNo = new DelegateCommand(ButtonCommandNo);
                }
                return commandNo;
            }
        }
        public ICommand commandCancel;
        public ICommand CommandCancel 
        {
            get 
            {
                if (commandCancel == null)
                {
                    commandCancel = new DelegateCommand(ButtonCommandCancel);
                }

                return commandCancel;
            }
        }

        /// <summary>
        /// Texts for the Yes, No and Cancel buttons as set through the placeholder; a null text
        /// does not hide a button.
        /// </summary>
        private string buttonText1;
        public string ButtonYesText
        {
            get { return buttonText1; }
            set { SetProperty(ref buttonText1, value); }
        }

        private string buttonText2;
        public string ButtonNoText
        {
            get { return buttonText2; }
            set { SetProperty(ref buttonText2, value); }
        }

        private string buttonText3;
        public string ButtonCancelText
        {
            get { return buttonText3; }
            set { SetProperty(ref buttonText3, value); }
        }

        /// <summary>
        /// True for YesNo and YesNoCancel; IsNoButtonVisible uses the same rule, and
        /// IsCancelButtonVisible is true only for YesNoCancel.
        /// </summary>
        public bool IsYesButtonVisible
        {
            get
            {
                if (ViewType == eViewType.YesNo || viewType == eViewType.YesNoCancel)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }
        public bool IsNoButtonVisible
        {
            get
            {
                if (ViewType == eViewType.YesNo || viewType == eViewType.YesNoCancel)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }
        public bool IsCancelButtonVisible
        {
            get
            {
                if (viewType == eViewType.YesNoCancel)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Leaves the timer running if it was running; its later tick finds the view Hidden and
        /// does nothing.
        /// </summary>
        public void HideTimeoutView()
        {
            if (ViewType == eViewType.Timeout)
            {
                ViewType = eViewType.Hidden;
            }
        }

        /// <summary>
        /// Exactly one of these four flags is true for Information, Question, Warning or Error, and
        /// none is true for None.
        /// </summary>
        public bool IsIconInformationVisible
        {
            get
            {
                return MessageType == eMessageType.Information;
            }
        }
        public bool IsIconQuestionVisible
        {
            get
            {
                return MessageType == eMessageType.Question;
            }
        }
        public bool IsIconWarningVisible
        {
            get
            {
                return MessageType == eMessageType.Warning;
            }
        }
        public bool IsIconErrorVisible
        {
            get
            {
                return MessageType == eMessageType.Error;
            }
        }
    }
}
