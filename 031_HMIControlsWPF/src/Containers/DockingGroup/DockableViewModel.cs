/*
 * Base view model for a dockable panel: the data id and parent docking group are fixed at
 * construction, and subclasses set the title and icon URI.
 */
using HMI.UI.Utils;

namespace HMI.Controls.WPF.Containers.DockingGroup
{
	public abstract class DockableViewModel : NotificationObject, IDockableViewModel
	{
		public DockableViewModel(string dataId, IDockingGroupViewModel parentContainer)
		{
			ParentContainer = parentContainer;
			DataId = dataId;
		}

		public string DataId { get; private set; }

		public IDockingGroupViewModel ParentContainer { get; }

		public string Title { get; protected set; }

		public string IconUri { get; protected set; }
	}
}
