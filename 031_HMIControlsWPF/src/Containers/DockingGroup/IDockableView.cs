/*
 * Pairs a docked view with its IDockableViewModel, which callers can read and replace.
 */
namespace HMI.Controls.WPF.Containers.DockingGroup
{
    public interface IDockableView
    {
        IDockableViewModel ViewModel { get; set; }
    }
}
