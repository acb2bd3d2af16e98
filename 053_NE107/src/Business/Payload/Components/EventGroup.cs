using System.Collections.Generic;

namespace NE107.Business.Payload.Components
{
    /// <summary>
    /// A status bit of the device (Id: its bit number) with the events it stands for, and the
    /// categories it is mapped to.
    /// </summary>
    public class EventGroup
    {
        public int Id { get; set; }

        public string Label { get; set; }

        public string Description { get; set; }

        /// <summary> True when the device does not let the categories of this group be changed.</summary>
        public bool MappingFixed { get; set; }

        /// <summary> The masks of the categories the group is mapped to.</summary>
        public ulong CategoryMask { get; set; }

        public List<Event> Events { get; } = new List<Event>();

        public IEnumerable<Event> GetAllEvents()
        {
            return this.Events;
        }
    }
}
