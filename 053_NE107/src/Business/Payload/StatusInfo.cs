using System.Collections.Generic;
using System.Linq;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using NE107.Business.Payload.Components;

namespace NE107.Business.Payload
{
    /// <summary>
    /// The NE107 status of a device: its categories, event groups and events, and the status words
    /// last read, from which the raised ones are decoded. It is the payload of the plug-ins' state
    /// machines.
    /// </summary>
    public class StatusInfo : IPayload
    {
        private readonly bool withMeasurementValue;
        private ulong[] statusWords = new ulong[0];
        private ulong[] extendedWords = new ulong[0];
        private bool measurementRead;

        /// <param name="bus">The bus, which decides how the status words are decoded.</param>
        /// <param name="withMeasurementValue">True when a measurement is read with the status.</param>
        /// <param name="isCompressionEnabled">True when the events of a group are told apart by extended bits.</param>
        public StatusInfo(BusType bus, bool withMeasurementValue, bool isCompressionEnabled)
        {
            this.Bus = bus;
            this.withMeasurementValue = withMeasurementValue;
            this.IsCompressionEnabled = isCompressionEnabled;
        }

        public BusType Bus { get; private set; }

        public bool IsCompressionEnabled { get; private set; }

        public bool WithMeasurementValue => this.withMeasurementValue;

        public List<Category> Categories { get; } = new List<Category>();

        public List<EventGroup> EventGroups { get; } = new List<EventGroup>();

        public static StatusInfo TryParse(IPayload payload)
        {
            return payload as StatusInfo;
        }

        public IEnumerable<Category> GetCategories()
        {
            return this.Categories;
        }

        public IEnumerable<EventGroup> GetEventGroups(bool includeMappingFixed)
        {
            return this.EventGroups.Where(group => includeMappingFixed || !group.MappingFixed);
        }

        /// <summary>
        /// The categories with a raised group, the highest mask bit (the most severe) first.
        /// </summary>
        public List<Category> GetRaisedCategories()
        {
            return this.Categories.Where(category => this.GetRaisedGroups(category.Id).Count > 0).OrderByDescending(category => category.MaskBit).ToList();
        }

        /// <summary>
        /// The raised groups, those of the most severe category first.
        /// </summary>
        public List<EventGroup> GetRaisedGroups()
        {
            return this.GetRaisedCategories().SelectMany(category => this.GetRaisedGroups(category.Id)).Distinct().ToList();
        }

        public List<EventGroup> GetRaisedGroups(int categoryId)
        {
            Category category = this.Categories.FirstOrDefault(c => c.Id == categoryId);
            return this.EventGroups.Where(group => category != null && this.IsRaised(group, category)).ToList();
        }

        /// <summary>
        /// The events of a group: with compression, an event that has an extended bit only while
        /// that bit is set.
        /// </summary>
        public IEnumerable<Event> GetRaisedEvents(int groupId)
        {
            EventGroup group = this.EventGroups.First(g => g.Id == groupId);
            return group.Events.Where(e => !this.IsCompressionEnabled || !e.HasExtendedBit
                || IsBitSet(this.extendedWords, e.ExtendedParameterIndex - 1, e.ExtendedBitIndex - 1)).ToList();
        }

        public bool MeasurementValueMeaningful()
        {
            return this.withMeasurementValue && this.measurementRead;
        }

        internal void SetStatus(ulong[] status, ulong[] extended, bool measurement)
        {
            this.statusWords = status;
            this.extendedWords = extended;
            this.measurementRead = measurement;
        }

        /// <summary>
        /// Takes the mapping words (word k: the groups of the category of mask bit k + 1; a group in
        /// none gets the category of mask bit 0) and the enable words of the extended events.
        /// </summary>
        internal void SetMapping(ulong[] map, ulong[] extendedMap)
        {
            foreach (EventGroup group in this.EventGroups)
            {
                ulong mask = 0;
                for (int k = 0; k < map.Length; k++)
                {
                    if (IsBitSet(map, k, group.Id))
                    {
                        mask |= 1UL << (k + 1);
                    }
                }

                group.CategoryMask = mask == 0 ? 1UL : mask;
                foreach (Event e in group.Events.Where(e => e.HasExtendedBit && e.ExtendedParameterIndex <= extendedMap.Length))
                {
                    e.Enabled = IsBitSet(extendedMap, e.ExtendedParameterIndex - 1, e.ExtendedBitIndex - 1);
                }
            }
        }

        /// <summary>
        /// Fills the mapping and enable words from the groups and events, as <see cref="SetMapping"/> reads them.
        /// </summary>
        internal void GetMapping(ulong[] map, ulong[] extendedMap)
        {
            System.Array.Clear(map, 0, map.Length);
            System.Array.Clear(extendedMap, 0, extendedMap.Length);
            foreach (EventGroup group in this.EventGroups)
            {
                for (int k = 0; k < map.Length; k++)
                {
                    if ((group.CategoryMask & (1UL << (k + 1))) != 0)
                    {
                        map[k] |= 1UL << group.Id;
                    }
                }

                foreach (Event e in group.Events.Where(e => e.HasExtendedBit && e.Enabled && e.ExtendedParameterIndex <= extendedMap.Length))
                {
                    extendedMap[e.ExtendedParameterIndex - 1] |= 1UL << (e.ExtendedBitIndex - 1);
                }
            }
        }

        /// <summary>
        /// FF: status word k is the active word of the category of mask bit k + 1, its bit n set
        /// while group n is raised in it. HART: the status bytes hold bit n of the device status
        /// (byte n / 8, bit n % 8), which raises group n in the categories of its mask.
        /// </summary>
        private bool IsRaised(EventGroup group, Category category)
        {
            if (this.Bus == BusType.FoundationFieldbus)
            {
                return IsBitSet(this.statusWords, category.MaskBit - 1, group.Id);
            }

            return (group.CategoryMask & category.Mask) != 0 && IsBitSet(this.statusWords, group.Id / 8, group.Id % 8);
        }

        private static bool IsBitSet(ulong[] words, int index, int bit)
        {
            return index >= 0 && index < words.Length && ((words[index] >> bit) & 1UL) != 0;
        }
    }
}
