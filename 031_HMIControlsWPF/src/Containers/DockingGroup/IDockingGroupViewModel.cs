/*
 * Contract for a group of panels hosted in a Telerik RadDocking: panels are added and removed by
 * view and kept as RadPane items. Their arrangement is stored and restored under LayoutId, and
 * ClearContent empties the group.
 */
using System.Collections.ObjectModel;
using Telerik.Windows.Controls;

namespace HMI.Controls.WPF.Containers.DockingGroup
{
    public interface IDockingGroupViewModel
    {
        RadDocking DockingManager { get; }
        ObservableCollection<RadPane> Panels { get; }
        string LayoutId { get; }
        void StoreLayout();
        void RestoreLayout();
        void AddPanel(IDockableView view);
        void RemovePanel(IDockableView view);
        void ClearContent();
    }
}
