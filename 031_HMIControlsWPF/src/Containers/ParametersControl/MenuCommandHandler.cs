using System;
using System.Globalization;
using System.Windows.Input;

namespace HMI.Controls.WPF.Containers.ParametersControl
{
    /// <summary>
    /// The command of a context menu entry: runs its action and carries the entry's key gesture.
    /// </summary>
    public class MenuCommandHandler : ICommand
    {
        private readonly Action<object> action;

        public MenuCommandHandler(Action<object> action, KeyGesture gesture)
        {
            this.action = action;
            Gesture = gesture;
        }

        public event EventHandler CanExecuteChanged { add { } remove { } }

        public KeyGesture Gesture { get; }

        /// <summary>
        /// The gesture as the menu shows it ("F1"), or empty without a gesture.
        /// </summary>
        public string GestureText
        {
            get { return Gesture?.GetDisplayStringForCulture(CultureInfo.CurrentCulture) ?? string.Empty; }
        }

        public bool CanExecute(object parameter)
        {
            return true;
        }

        public void Execute(object parameter)
        {
            action(parameter);
        }
    }
}
