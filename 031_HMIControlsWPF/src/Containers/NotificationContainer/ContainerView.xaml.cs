/*
 * A WPF user control that shows a notification with a title, a message, an optional loader, one of
 * four icons and up to three buttons (yes, no, cancel). Its dependency properties are the targets
 * for bindings to a notification view model. Three private handlers react to the UI: a visibility
 * change forces a new layout measure, a mouse release anywhere inside the control asks a
 * NotificationContainerViewModel data context to hide its timeout view, and a button click passes
 * the clicked element to NotificationCommandClick.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;



namespace HMI.Controls.WPF.Containers.NotificationContainer
{
    /// <summary>
    /// Interaction logic for ContainerView.xaml
    /// </summary>
    public partial class ContainerView : UserControl
    {
        public ContainerView ()
        {
            // InitializeComponent builds the element tree declared in ContainerView.xaml. It must
            // run before any named element or bound property is used.
            InitializeComponent();
        }

        /// <summary>
        /// The handler takes DependencyPropertyChangedEventArgs, which is the signature of a
        /// visibility-change event. Its arguments are ignored and it only triggers a re-layout.
        /// </summary>
        private void OnVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Invalidating the measure makes WPF recompute the control's desired size on the next
            // layout pass, so a control that has just been shown or hidden gets a size that
            // matches its new state.
            this.InvalidateMeasure();
        }

        /// <summary>
        /// Preview mouse events tunnel from the root down, so this runs for a release over any
        /// child, including the buttons, before the child handles it. The event is not marked
        /// handled, so the child still receives it.
        /// </summary>
        private void OnPreviewMouseUp(object sender, MouseButtonEventArgs e)
        {
            // The type pattern fails when the DataContext is null or of another type, and then the
            // release is ignored.
            if (this.DataContext is HMI.Controls.WPF.Containers.NotificationContainer.NotificationContainerViewModel viewModel)
            {
                viewModel.HideTimeoutView();
            }
        }

        #region Properties bound to the notification view model

        /// <summary>
        /// None of the registrations pass metadata, so each property starts at its type's default:
        /// false for the bools, null for the strings and commands. nameof keeps the registered name
        /// equal to the CLR wrapper's name. The wrappers only call GetValue and SetValue because
        /// bindings set the dependency property directly and skip the wrapper.
        /// </summary>
        public static readonly DependencyProperty ShowViewProperty = DependencyProperty.Register(nameof(ShowView), typeof(bool), typeof(ContainerView));
        public bool ShowView { get { return (bool)GetValue(ShowViewProperty); } set { SetValue(ShowViewProperty, value); } }

        public static readonly DependencyProperty TitleMessageProperty = DependencyProperty.Register(nameof(TitleMessage), typeof(string), typeof(ContainerView));
        public string TitleMessage { get { return (string)GetValue(TitleMessageProperty); } set { SetValue(TitleMessageProperty, value); } }

        /// <summary>
        /// Unless a value is bound, MessageType starts at the enum's zero value.
        /// </summary>
        public static readonly DependencyProperty MessageTypeProperty = DependencyProperty.Register(nameof(MessageType), typeof(eMessageType), typeof(ContainerView));
        public eMessageType MessageType { get { return (eMessageType)GetValue(MessageTypeProperty); } set { SetValue(MessageTypeProperty, value); } }

        public static readonly DependencyProperty TextMessageProperty = DependencyProperty.Register(nameof(TextMessage), typeof(string), typeof(ContainerView));
        public string TextMessage { get { return (string)GetValue(TextMessageProperty); } set { SetValue(TextMessageProperty, value); } }

        /// <summary>
        /// Each button's visibility, text and command are separate properties. A button's flag can
        /// be true while its text or command is still null.
        /// </summary>
        public static readonly DependencyProperty IsYesButtonVisibleProperty = DependencyProperty.Register(nameof(IsYesButtonVisible), typeof(bool), typeof(ContainerView));
        public bool IsYesButtonVisible { get { return (bool)GetValue(IsYesButtonVisibleProperty); } set { SetValue(IsYesButtonVisibleProperty, value); } }

        public static readonly DependencyProperty IsNoButtonVisibleProperty = DependencyProperty.Register(nameof(IsNoButtonVisible), typeof(bool), typeof(ContainerView));
        public bool IsNoButtonVisible { get { return (bool)GetValue(IsNoButtonVisibleProperty); } set { SetValue(IsNoButtonVisibleProperty, value); } }

        public static readonly DependencyProperty IsCancelButtonVisibleProperty = DependencyProperty.Register(nameof(IsCancelButtonVisible), typeof(bool), typeof(ContainerView));
        public bool IsCancelButtonVisible { get { return (bool)GetValue(IsCancelButtonVisibleProperty); } set { SetValue(IsCancelButtonVisibleProperty, value); } }

        public static readonly DependencyProperty ButtonYesTextProperty = DependencyProperty.Register(nameof(ButtonYesText), typeof(string), typeof(ContainerView));
        public string ButtonYesText { get { return (string)GetValue(ButtonYesTextProperty); } set { SetValue(ButtonYesTextProperty, value); } }

        public static readonly DependencyProperty ButtonNoTextProperty = DependencyProperty.Register(nameof(ButtonNoText), typeof(string), typeof(ContainerView));
        public string ButtonNoText { get { return (string)GetValue(ButtonNoTextProperty); } set { SetValue(ButtonNoTextProperty, value); } }

        public static readonly DependencyProperty ButtonCancelTextProperty = DependencyProperty.Register(nameof(ButtonCancelText), typeof(string), typeof(ContainerView));
        public string ButtonCancelText { get { return (string)GetValue(ButtonCancelTextProperty); } set { SetValue(ButtonCancelTextProperty, value); } }

        public static readonly DependencyProperty CommandYesProperty = DependencyProperty.Register(nameof(CommandYes), typeof(ICommand), typeof(ContainerView));
        public ICommand CommandYes { get { return (ICommand)GetValue(CommandYesProperty); } set { SetValue(CommandYesProperty, value); } }

        public static readonly DependencyProperty CommandNoProperty = DependencyProperty.Register(nameof(CommandNo), typeof(ICommand), typeof(ContainerView));
        public ICommand CommandNo { get { return (ICommand)GetValue(CommandNoProperty); } set { SetValue(CommandNoProperty, value); } }

        public static readonly DependencyProperty CommandCancelProperty = DependencyProperty.Register(nameof(CommandCancel), typeof(ICommand), typeof(ContainerView));
        public ICommand CommandCancel { get { return (ICommand)GetValue(CommandCancelProperty); } set { SetValue(CommandCancelProperty, value); } }

        /// <summary>
        /// Defaults to false, like every bool here, until a binding supplies a value.
        /// </summary>
        public static readonly DependencyProperty IsLoaderVisibleProperty = DependencyProperty.Register(nameof(IsLoaderVisible), typeof(bool), typeof(ContainerView));
        public bool IsLoaderVisible { get { return (bool)GetValue(IsLoaderVisibleProperty); } set { SetValue(IsLoaderVisibleProperty, value); } }

        /// <summary>
        /// The four icon flags are independent. Nothing in this class stops more than one of them
        /// from being true at the same time.
        /// </summary>
        public static readonly DependencyProperty IsIconInformationVisibleProperty = DependencyProperty.Register(nameof(IsIconInformationVisible), typeof(bool), typeof(ContainerView));
        public bool IsIconInformationVisible { get { return (bool)GetValue(IsIconInformationVisibleProperty); } set { SetValue(IsIconInformationVisibleProperty, value); } }

        public static readonly DependencyProperty IsIconQuestionVisibleProperty = DependencyProperty.Register(nameof(IsIconQuestionVisible), typeof(bool), typeof(ContainerView));
        public bool IsIconQuestionVisible { get { return (bool)GetValue(IsIconQuestionVisibleProperty); } set { SetValue(IsIconQuestionVisibleProperty, value); } }

        public static readonly DependencyProperty IsIconWarningVisibleProperty = DependencyProperty.Register(nameof(IsIconWarningVisible), typeof(bool), typeof(ContainerView));
        public bool IsIconWarningVisible { get { return (bool)GetValue(IsIconWarningVisibleProperty); } set { SetValue(IsIconWarningVisibleProperty, value); } }

        public static readonly DependencyProperty IsIconErrorVisibleProperty = DependencyProperty.Register(nameof(IsIconErrorVisible), typeof(bool), typeof(ContainerView));
        public bool IsIconErrorVisible { get { return (bool)GetValue(IsIconErrorVisibleProperty); } set { SetValue(IsIconErrorVisibleProperty, value); } }

        /// <summary>
        /// This command receives the clicked element as its parameter, not the click event
        /// arguments.
        /// </summary>
        public static readonly DependencyProperty NotificationCommandClickProperty = DependencyProperty.Register(nameof(NotificationCommandClick), typeof(ICommand), typeof(ContainerView));
        public ICommand NotificationCommandClick { get { return (ICommand)GetValue(NotificationCommandClickProperty); } set { SetValue(NotificationCommandClickProperty, value); } }

        #endregion

        /// <summary>
        /// A click on any of the buttons is reported through NotificationCommandClick before the
        /// button's own command runs.
        /// </summary>
        private void OnButtonClick(object sender, RoutedEventArgs e)
        {
            // e.OriginalSource is the deepest element that raised the click, which may not be the
            // same as sender. The null-conditional call makes the click a no-op here when no
            // command is bound.
            NotificationCommandClick?.Execute(e.OriginalSource);
        }
    }
}
