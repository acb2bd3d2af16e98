/*
 * An ICommand for WPF bindings. Execute and CanExecute pass their parameter to the delegates given
 * at construction. CanExecuteChanged fires only when RaiseCanExecuteChanged is called, so a view
 * model must call it after changing any state its canExecute delegate reads. Otherwise bound
 * controls keep their old enabled state.
 */
using System;
using System.Windows.Input;

namespace HMI.UI.Utils
{
    /// <summary>
    /// A command that calls the given methods; without a canExecute method it can always execute.
    /// </summary>
    public class DelegateCommand : ICommand
    {
        private readonly Action<object> executeMethod;
        private readonly Func<object, bool> canExecuteMethod;

        public DelegateCommand(Action<object> executeMethod, Func<object, bool> canExecuteMethod = null)
        {
            this.executeMethod = executeMethod;
            this.canExecuteMethod = canExecuteMethod;
        }

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return this.canExecuteMethod == null || this.canExecuteMethod(parameter);
        }

        public void Execute(object parameter)
        {
            this.executeMethod(parameter);
        }

        public void RaiseCanExecuteChanged()
        {
            this.CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
