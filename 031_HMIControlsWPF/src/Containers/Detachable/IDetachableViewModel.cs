/*
 * Adds to IContainer's language members the content, detached state, detach and focus commands and
 * CloseDetached of a detachable view.
 */
using System.Windows.Controls;
using System.Windows.Input;

namespace HMI.Controls.WPF.Containers.Detachable
{
    public interface IDetachableViewModel : IContainer
    {
        UserControl Content { get; }
        bool IsDetached { get; }

        ICommand DetachCommand { get; }

        ICommand FocusDetachedCommand { get; }

        void CloseDetached();
    }
}
