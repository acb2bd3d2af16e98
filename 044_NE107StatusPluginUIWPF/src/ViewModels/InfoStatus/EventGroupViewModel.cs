using HMI.UI.Utils;

namespace NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus
{
    /// <summary>
    /// View model for event group.
    /// </summary>
    public class EventGroupViewModel : NotificationObject, IEventItem
    {
        #region Constructors
        /// <summary>
        /// Constructor of class <see cref="EventGroupViewModel"/>; a derived class sets the values.
        /// </summary>
        public EventGroupViewModel()
        {
        }

        /// <summary>
        /// Constructor of class <see cref="EventGroupViewModel"/>.
        /// </summary>
        /// <param name="id"> The id of the event group.</param>
        /// <param name="name"> The name of the event group.</param>
        /// <param name="description"> The description of the event group.</param>
        public EventGroupViewModel(int id, string name, string description)
        {
            Id = id;
            Name = name;
            Description = description;
        }
        #endregion

        #region Properties
        /// <summary> Gets or sets the id of the event group.</summary>
        public int Id { get; set; }

        /// <summary> Gets or sets the name of the event group.</summary>
        public string Name { get; set; }

        /// <summary> Gets or sets the description of the event group.</summary>
        public string Description { get; set; }
        #endregion
    }
}
