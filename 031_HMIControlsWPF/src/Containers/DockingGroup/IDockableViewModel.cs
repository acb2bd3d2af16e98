/*
 * Data a docked view supplies: its parent group, its title, an icon URI and a data identifier.
 */
namespace HMI.Controls.WPF.Containers.DockingGroup
{
    public interface IDockableViewModel
    {
        IDockingGroupViewModel ParentContainer { get; }
        string Title { get; }
        string IconUri { get; }
        string DataId { get; }
    }
}
