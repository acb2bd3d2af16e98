/*
 * Fills a StatusInfo from three information sets named by the contract config: categories, event
 * groups and events. Each entry's fields are converted with EnumFieldConverter. Groups must be
 * loaded before events, because each event is attached to the already-added group whose ID matches
 * its Group field.
 */
using System.Collections.Generic;
using System.Linq;
using HMI.Core.Infrastructure.ContractGeneration;
using HMI.Core.Infrastructure.Interfaces;
using NE107.Business.Payload.Components;
using NE107.Contract;

namespace NE107.Business.Payload
{
    /// <summary>
    /// Fills a status info with the categories, event groups and events of the information sets
    /// that the contract names.
    /// </summary>
    public static class PayloadInitializer
    {
        public static void Initialize(StatusInfo info, NE107ContractConfig config, IEnvironment environment)
        {
            // Categories keep the order of the information set; GetRaisedCategories later orders
            // them by MaskBit.
            foreach (IDictionary<string, string> entry in environment.GetInformationSet(config.Categories.Value).Values)
            {
                info.Categories.Add(new Category
                {
                    Id = EnumFieldConverter<int>.Convert(entry["ID"]),
                    Label = entry["Name"],
                    Description = entry["Description"],
                    IconName = entry["Icon"],
                    MaskBit = EnumFieldConverter<int>.Convert(entry["MaskBit"])
                });
            }

            // CategoryMask holds category mask bits: a value of 6 sets bits 1 and 2, mapping the
            // group to both of those categories. SetMapping replaces it when a mapping is read.
            foreach (IDictionary<string, string> entry in environment.GetInformationSet(config.EventGroups.Value).Values)
            {
                info.EventGroups.Add(new EventGroup
                {
                    Id = EnumFieldConverter<int>.Convert(entry["ID"]),
                    Label = entry["Name"],
                    Description = entry["Description"],
                    CategoryMask = EnumFieldConverter<ulong>.Convert(entry["CategoryMask"]),
                    MappingFixed = EnumFieldConverter<bool>.Convert(entry["MappingFixed"])
                });
            }

            foreach (IDictionary<string, string> entry in environment.GetInformationSet(config.Events.Value).Values)
            {
                // An event whose Group matches no loaded group makes First throw
                // InvalidOperationException.
                int groupId = EnumFieldConverter<int>.Convert(entry["Group"]);
                // ExtendedParameterIndex and ExtendedBitIndex count from 1, so an event with 0 in
                // either has no extended bit.
                info.EventGroups.First(group => group.Id == groupId).Events.Add(new Event
                {
                    Label = entry["Name"],
                    Description = entry["Description"],
                    Measures = entry["Measures"],
                    ExtendedParameterIndex = EnumFieldConverter<int>.Convert(entry["ExtendedParameterIndex"]),
                    ExtendedBitIndex = EnumFieldConverter<int>.Convert(entry["ExtendedBitIndex"])
                });
            }
        }
    }
}
