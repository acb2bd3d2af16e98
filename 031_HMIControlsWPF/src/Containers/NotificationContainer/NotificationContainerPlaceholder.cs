/*
 * A UserControl that shows a notification view and forwards its settings to a
 * NotificationContainerViewModel it creates in its constructor. Each dependency property's change
 * callback copies the new value into the matching view-model property. ViewType also flows back
 * the other way: when the view model hides itself it writes its own ViewType into the placeholder,
 * and that property binds two-way by default. OnInitialized replaces the control's Content with a
 * UserControlDefinedInXAML whose DataContext is the view model. Close stops the view model's hide
 * timer.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace HMI.Controls.WPF.Containers.NotificationContainer
{
    public class NotificationContainerPlaceholder : UserControl
    {
        /// <summary>
        /// Set in the constructor, before XAML or bindings can assign any property, so the
        /// callbacks below find it in place.
        /// </summary>
        public NotificationContainerViewModel ViewModel { get; private set; }

        public NotificationContainerPlaceholder()
        {
            // Passing this lets the view model write ViewType back into the placeholder.
            ViewModel = new NotificationContainerViewModel(this);            
        }

        #region Dependency properties
        /// <summary>
        /// Default values do not raise change callbacks, so the view model keeps its own initial
        /// values until a property is set. The defaults here match those values, except for the
        /// texts, which start empty here and null in the view model.
        /// </summary>
        public static readonly DependencyProperty ClosedProperty = DependencyProperty.Register(
            "Closed",
            typeof(Action<HideStateArgument>),
            typeof(NotificationContainerPlaceholder),
            new FrameworkPropertyMetadata(null, ClosedActionPropertyChanged));

        /// <summary>
        /// Called by the view model with the reason the view was hidden.
        /// </summary>
        public Action<HideStateArgument> Closed
        {
            get { return (Action<HideStateArgument>)GetValue(ClosedProperty); }
            set { SetValue(ClosedProperty, value); }
        }
        private static void ClosedActionPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // d is this class or a subclass, since the property is registered for
            // NotificationContainerPlaceholder.
            var placeholder = d as NotificationContainerPlaceholder;
            if (placeholder.ViewModel != null)
            {
                // The action is only stored; the view model calls it after it hides the view, with
                // Yes, No, Cancel or Timeout.
                placeholder.ViewModel.ClosedAction = e.NewValue as Action<HideStateArgument>;
            }
        }

        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register(
            "Title",
            typeof(string),
            typeof(NotificationContainerPlaceholder),
            new FrameworkPropertyMetadata(string.Empty, TitleChanged));

        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        private static void TitleChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var placeholder = d as NotificationContainerPlaceholder;
            if (placeholder.ViewModel != null)
            {
                placeholder.ViewModel.TitleMessage = e.NewValue as string;
            }
        }

        public static readonly DependencyProperty MessageProperty = DependencyProperty.Register(
            "Message",
            typeof(string),
            typeof(NotificationContainerPlaceholder),
            new FrameworkPropertyMetadata(string.Empty, MessageChanged));

        public string Message
        {
            get { return (string)GetValue(MessageProperty); }
            set { SetValue(MessageProperty, value); }
        }
        private static void MessageChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var placeholder = d as NotificationContainerPlaceholder;
            if (placeholder.ViewModel != null)
            {
                placeholder.ViewModel.TextMessage = e.NewValue as string;
            }
        }

        /// <summary>
        /// Two-way by default: when the view model hides the view after a timeout or a button
        /// press, it sets this property to Hidden, and a binding on it carries that back to its
        /// source.
        /// </summary>
        public static readonly DependencyProperty ViewTypeProperty = DependencyProperty.Register(
            "ViewType",
            typeof(eViewType),
            typeof(NotificationContainerPlaceholder),
            new FrameworkPropertyMetadata(eViewType.Hidden, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, ViewTypeChanged));

        public eViewType ViewType
        {
            get { return (eViewType)GetValue(ViewTypeProperty); }
            set { SetValue(ViewTypeProperty, value); }
        }

        private static void ViewTypeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var placeholder = d as NotificationContainerPlaceholder;
            if (placeholder.ViewModel != null)
            {
                // The view model sets the placeholder's ViewType back to the same value; WPF does
                // not call this callback again for an unchanged value, so the round trip ends
                // there.
                placeholder.ViewModel.ViewType = (eViewType)e.NewValue;
            }
        }

        public static readonly DependencyProperty MessageTypeProperty = DependencyProperty.Register(
            "MessageType",
            typeof(eMessageType),
            typeof(NotificationContainerPlaceholder),
            new FrameworkPropertyMetadata(eMessageType.None, MessageTypeChanged));

        public eMessageType MessageType
        {
            get { return (eMessageType)GetValue(MessageTypeProperty); }
            set { SetValue(MessageTypeProperty, value); }
        }
        private static void MessageTypeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var placeholder = d as NotificationContainerPlaceholder;
            if (placeholder.ViewModel != null)
            {
                // Selects which one of the four icon flags in the view model is true; None makes
                // all four false.
                placeholder.ViewModel.MessageType = (eMessageType)e.NewValue;
            }
        }

        /// <summary>
        /// The caller's view goes to the view model's Content, which raises no change notification.
        /// When loaded, UserControlDefinedInXAML may reset this view's DataContext to the
        /// placeholder's own.
        /// </summary>
        public static readonly DependencyProperty ViewContentProperty = DependencyProperty.Register(
            "ViewContent",
            typeof(FrameworkElement),
            typeof(NotificationContainerPlaceholder),
            new FrameworkPropertyMetadata(null, ViewContentChanged));

        public FrameworkElement ViewContent
        {
            get { return (FrameworkElement)GetValue(ViewContentProperty); }
            set { SetValue(ViewContentProperty, value); }
        }
        private static void ViewContentChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var placeholder = d as NotificationContainerPlaceholder;
            if (placeholder.ViewModel != null)
            {
                placeholder.ViewModel.Content = e.NewValue as FrameworkElement;
            }
        }

        /// <summary>
        /// uint.MaxValue, the default, turns automatic hiding off; any other value is a count of
        /// seconds for the view model's timer.
        /// </summary>
        public static readonly DependencyProperty SecondsToHideNotificationProperty = DependencyProperty.Register(
            "SecondsToHideNotification",
            typeof(uint),
            typeof(NotificationContainerPlaceholder),
            new FrameworkPropertyMetadata(uint.MaxValue, SecondsToNotificationChanged));

        public uint SecondsToHideNotification
        {
            get { return (uint)GetValue(SecondsToHideNotificationProperty); }
            set { SetValue(SecondsToHideNotificationProperty, value); }
        }

        private static void SecondsToNotificationChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var placeholder = d as NotificationContainerPlaceholder;
            if (placeholder.ViewModel != null)
            {
                // Each change to a value other than uint.MaxValue restarts the view model's timer
                // from zero.
                placeholder.ViewModel.SecondsToHideNotificationView = (uint)e.NewValue;
            }
        }

        public static readonly DependencyProperty ButtonYesTextProperty = DependencyProperty.Register(
            "ButtonYesText",
            typeof(string),
            typeof(NotificationContainerPlaceholder),
            new FrameworkPropertyMetadata(string.Empty, ButtonTextYesChanged));


        public string ButtonYesText
        {
            get { return (string)GetValue(ButtonYesTextProperty); }
            set { SetValue(ButtonYesTextProperty, value); }
        }

        private static void ButtonTextYesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var placeholder = d as NotificationContainerPlaceholder;
            if (placeholder.ViewModel != null)
            {
                // Texts for the three buttons; which buttons are shown depends on ViewType, not on
                // whether a text is set.
                placeholder.ViewModel.ButtonYesText = e.NewValue as string;
            }
        }

        public static readonly DependencyProperty ButtonNoTextProperty = DependencyProperty.Register(
            "ButtonNoText",
            typeof(string),
            typeof(NotificationContainerPlaceholder),
            new FrameworkPropertyMetadata(string.Empty, ButtonText2Changed));

        public string ButtonNoText
        {
            get { return (string)GetValue(ButtonNoTextProperty); }
            set { SetValue(ButtonNoTextProperty, value); }
        }

        private static void ButtonText2Changed(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var placeholder = d as NotificationContainerPlaceholder;
            if (placeholder.ViewModel != null)
            {
                placeholder.ViewModel.ButtonNoText = e.NewValue as string;
            }
        }

        public static readonly DependencyProperty ButtonCancelTextProperty = DependencyProperty.Register(
            "ButtonCancelText",
            typeof(string),
            typeof(NotificationContainerPlaceholder),
            new FrameworkPropertyMetadata(string.Empty, ButtonText3Changed));

        public string ButtonCancelText
        {
            get { return (string)GetValue(ButtonCancelTextProperty); }
            set { SetValue(ButtonCancelTextProperty, value); }
        }

        private static void ButtonText3Changed(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var placeholder = d as NotificationContainerPlaceholder;
            if (placeholder.ViewModel != null)
            {
                placeholder.ViewModel.ButtonCancelText = e.NewValue as string;
            }
        }
        #endregion

        /// <summary>
        /// Runs after XAML has set the properties. Any Content given directly is replaced, so the
        /// wrapped view has to be passed through ViewContent.
        /// </summary>
        protected override void OnInitialized(EventArgs e)
        {
            base.OnInitialized(e);
            Content = new UserControlDefinedInXAML(ViewModel);
        }

        /// <summary>
        /// After this the timer's Tick handler is gone, so a Timeout view is no longer hidden
        /// automatically even if the timer starts again.
        /// </summary>
        public void Close()
        {
            ViewModel?.StopNotification();            
        }
    }
}
