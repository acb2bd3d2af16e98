/*
 * Moves a UserControl out of its normal host into a separate maximized window, and back again.
 * OnDetach builds a DetachedWindow whose DataContext is this view model. It wraps the control in a
 * ContentPresenter inside a DPIAdapter, sets IsDetached and shows the window. Closing that window
 * with the Closing handler still attached puts the control back in Content and clears IsDetached.
 * CloseDetached removes that handler before closing, so the control is not handed back. Tooltip
 * texts come from the ITextTable given to InitializeLanguage and are reloaded on the UI dispatcher
 * at each language change.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using System.Windows.Threading;
using HMI.UI.Utils;
using System.Windows.Controls;
using HMI.Utils.Display;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Controls.WPF.Containers.Detachable
{
    public class DetachableViewModel : NotificationObject, IDetachableViewModel
    {
        /// <summary>
        /// Keys looked up in TextTable by LoadTexts; each result feeds one tooltip property.
        /// </summary>
        private static string TofrontBtnTooltipKey = "HMI.Controls.WPF.Detachable.ToFrontTooltip";
        private static string ReattachBtnTooltipKey = "HMI.Controls.WPF.Wizard.ReattachTooltip";
        private static string DetachBtnTooltipKey = "HMI.Controls.WPF.Detachable.DetacheTooltip";
        /// <summary>
        /// The window from the latest OnDetach; it stays set after the window closes, so null means
        /// only that OnDetach never ran.
        /// </summary>
        private DetachedWindow detachedWindow;
        /// <summary>
        /// Holds the control while it is shown in the detached window; AttachWindowContent reads
        /// the control back from here.
        /// </summary>
        ContentPresenter contentBox;
        private Dispatcher uiDispatcher;

        private UserControl content;
        private DelegateCommand detachCommand;
        private DelegateCommand attachCommand;
        private DelegateCommand focusDetachCommand;

        bool isDetached = false;

        string toFrontTooltip;
        string detachTooltip;
        string rettachTooltip;

        public DetachableViewModel(UserControl content)
        {
            // Captured once here so LoadTexts can post tooltip updates to the UI thread whoever
            // calls it; Application.Current must exist when this runs.
            this.uiDispatcher = Application.Current.Dispatcher;
            this.Content = content;
            detachCommand = new DelegateCommand(OnDetach);
            focusDetachCommand = new DelegateCommand(OnFocusDetached);
            attachCommand = new DelegateCommand(OnAttach);
        }

        public UserControl Content
        {
            get
            {
                return content;
            }
            set
            {
                SetProperty(ref content, value);
            }
        }

        public ICommand DetachCommand => detachCommand;

        public ICommand AttachCommand => attachCommand;

        public ICommand FocusDetachedCommand => focusDetachCommand;

        public bool IsDetached
        {
            get
            {
                return isDetached;
            }
            set
            {
                SetProperty(ref isDetached, value);
            }
        }

        public string ToFrontTooltip
        {
            get
            {
                return toFrontTooltip;
            }
            set
            {
                SetProperty(ref toFrontTooltip, value);
            }
        }

        public string DetachTooltip
        {
            get
            {
                return detachTooltip;
            }
            set
            {
                SetProperty(ref detachTooltip, value);
            }
        }

        public string RettachTooltip
        {
            get
            {
                return rettachTooltip;
            }
            set
            {
                SetProperty(ref rettachTooltip, value);
            }
        }
        public virtual ITextTable TextTable
        {
            get;
            private set;
        }

        public void CloseDetached()
        {
            if (detachedWindow == null)
            {
                return;
            }

            // The handler is removed first so that closing does not run AttachWindowContent; the
            // control stays in the closed window and IsDetached stays true.
            detachedWindow.Closing -= OnDetachedClosing;
            detachedWindow.Close();
        }

        private void OnDetach(object obj)
        {
            // A second detach replaces the field; unhooking the old window keeps its later closing
            // from restoring content through the new contentBox.
            if (detachedWindow != null)
            {
                detachedWindow.Closing -= OnDetachedClosing;
            }

            detachedWindow = new DetachedWindow();
            detachedWindow.DataContext = this;
            detachedWindow.Icon = new BitmapImage(new Uri("pack://application:,,,/HMI.UI;component/Resources/Icons/detach_ico.png"));
            detachedWindow.WindowState = WindowState.Maximized;
            contentBox = new ContentPresenter();
            detachedWindow.Closing += OnDetachedClosing;
            // The DPIAdapter becomes the window's InnerControl and the presenter takes the control
            // from Content, while Content itself keeps the same reference.
            var control = new DPIAdapter();
            control.Child = this.contentBox;
            contentBox.Content = this.Content;

            detachedWindow.InnerControl = control;
            IsDetached = true;
            detachedWindow.Show();
        }
        /// <summary>
        /// Runs whenever the detached window closes with this handler attached: through the
        /// window's attach button, the title bar, or OnAttach.
        /// </summary>
        private void OnDetachedClosing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            AttachWindowContent();
        }

        /// <summary>
        /// Returns false only when no window was ever created.
        /// </summary>
        private bool AttachWindowContent()
        {
            if (detachedWindow == null)
            {
                return false;
            }

            // Clearing Content and then assigning the control back gives two separate property
            // changes, so bindings on Content take up the control again although the reference is
            // the same.
            Content = null;
            Content = contentBox.Content as UserControl;
            IsDetached = false;
            return true;
        }

        private void OnAttach(object obj)
        {
            // Close raises Closing, whose handler runs AttachWindowContent a second time with the
            // same outcome.
            if (AttachWindowContent())
            {
                detachedWindow.Close();
            }
        }

        private void OnFocusDetached(object obj)
        {
            // Does nothing while attached or before any detach.
            if (!IsDetached || detachedWindow == null)
            {
                return;
            }

            // A minimized window is brought back to Normal, not to the Maximized state it opened
            // in, before it gets focus.
            if (detachedWindow.WindowState == WindowState.Minimized)
            {
                detachedWindow.WindowState = WindowState.Normal;
            }

            detachedWindow.Focus();
        }

        private void LoadTexts()
        {
            // BeginInvoke queues the update, so the tooltips change after this call returns; with
            // no TextTable all three become null.
            uiDispatcher.BeginInvoke(new Action(() =>
            {
                ToFrontTooltip = TextTable?.GetText(TofrontBtnTooltipKey, "");
                DetachTooltip = TextTable?.GetText(DetachBtnTooltipKey, "");
                RettachTooltip = TextTable?.GetText(ReattachBtnTooltipKey, "");
            }));
        }

        /// <summary>
        /// Call this before relying on OnLanguageChanged; until then TextTable is null and every
        /// reload leaves the tooltips null.
        /// </summary>
        public void InitializeLanguage(ITextTable txtTable)
        {
            TextTable = txtTable;
            LoadTexts();
        }
        public virtual void OnLanguageChanged()
        {
            LoadTexts();
        }
    }
}
