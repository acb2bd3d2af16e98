using System.Collections.ObjectModel;
using HMI.UI.Utils;
using NE107.Business.Payload.Components;
using NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus;
using NE107StatusPlugin.UI.WPF.ViewModels.Utils;

namespace NE107StatusPlugin.UI.WPF.ViewModels.Status
{
    /// <summary>
    /// View model for category status.
    /// </summary>
    public class CategoryStatusViewModel : NotificationObject
    {
        #region Fields of properties
        /// <summary>
        /// Replacing the whole collection raises a change notification; item changes come from the
        /// collection itself.
        /// </summary>
        private ObservableCollection<IStatusTreeItemViewModel> statusItems;
        #endregion

        #region Fields of methods
        private int categoryMask;
        private EventViewModel selectedEvent;
        #endregion

        #region Properties
        #region Template properties

        /// <summary>
        /// Gets the bit mask of the event.
        /// </summary>
        public int CategoryMaskBit 
        {
            get
            {
                // The setter stores a bit position and the getter returns the mask, e.g. setting 3
                // reads back 8; a read value is not what was written.
                return 1 << categoryMask;
            }
            set
            {
                categoryMask = value;
            }
        }

        /// <summary>
        /// Gets the status view.
        /// </summary>
        public StatusViewModel StatusView { get; set; }

        /// <summary>
        /// Collection of event view model.
        /// </summary>
        public ObservableCollection<IStatusTreeItemViewModel> StatusItems
        {
            get
            {
                return statusItems;
            }
            set
            {
                SetProperty(ref statusItems, value);
                
            }
        }

        /// <summary>
        /// Gets the event selected last, whose description and action are shown.
        /// </summary>
        public EventViewModel SelectedEvent
        {
            get { return selectedEvent; }
            private set { SetProperty(ref selectedEvent, value); }
        }
        #endregion
        #endregion

        /// <summary>
        /// Called by an event row when it is selected.
        /// </summary>
        internal void OnSelectionChanged(EventTreeItemViewModel item)
        {
            SelectedEvent = item.Event;
        }
    }
}
