using HMI.UI.Utils;
using NE107.Business.Payload.Components;

namespace NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus
{
    /// <summary>
    /// View model for event.
    /// </summary>
    public class EventViewModel : NotificationObject, IEventItem
    {
        #region Constructors
        /// <summary>
        /// Constructor of class <see cref="EventViewModel"/>.
        /// </summary>
        /// <param name="event"> The instance of <see cref="Event"/>.</param>
        /// <param name="name"> The name of <see cref="Event"/>. </param>
        /// <param name="description"> The description of <see cref="Event"/>. </param>
        /// <param name="action"> The action of <see cref="Event"/>. </param> 
        public EventViewModel(Event @event, string name, string description, string action)
        {
            Event = @event;
            Name = name;
            Description = description;
            Action = action;
        }

        /// <summary>
        /// Constructor of class <see cref="EventViewModel"/>.
        /// </summary>
        /// <param name="evnt"> The instance of <see cref="Event"/>.</param>
        public EventViewModel(Event evnt)
        {
            Event = evnt;
            // Takes the label, description and measures from the event, matching the four-argument
            // constructor as used by the status tree.
            Name = evnt.Label;
            Description = evnt.Description;
            Action = evnt.Measures;
        }
        #endregion

        #region Properties

        #region Template properties
        /// <summary> Gets the name of the event.</summary>       
        public string Name { get; protected set; }

        /// <summary> Gets the description of the event.</summary>       
        public string Description { get; protected set; }

        /// <summary> Gets the action of the event.</summary>       
        public string Action { get; protected set; }

        /// <summary> Gets or sets the value indicating if the event is enabled.</summary>       
        public bool IsEnabled
        {
            get
            {
                // A view model without an event shows as disabled and ignores writes.
                if (Event == null) { return false; }
                return Event.Enabled;
            }
            set
            {
                if (Event == null) { return; }
                // Writes through to the shared Event object, so other views of the same event see
                // the change after Refresh.
                Event.Enabled = value;                
                RaisePropertyChanged("IsEnabled");
            }
        }

        /// <summary> Gets the instance of the event.</summary>
        public Event Event { get; protected set; }
        #endregion

        #endregion

        /// <summary>
        /// Method of refreshing the enabled state in the UI.
        /// </summary>
        public void Refresh()
        {
            // Lets views update after Event.Enabled was changed elsewhere.
            RaisePropertyChanged("IsEnabled");
        }
    }
}
