/*
 * Holds one category choice inside an event group of the mapping editor: its label, a description
 * that combines the label and the category text, its icon, and a presence flag the UI binds to.
 * The setter on that flag behaves differently in single-selection and multi-selection groups,
 * while SetPresence always stores the given value as is.
 */
using HMI.UI.Utils;
using NE107.Business.Payload.Components;

namespace NE107StatusPlugin.UI.WPF.ViewModels.Mapping
{
    public class CategoryMappingViewModel : NotificationObject
    {
        public Category Category { get; private set; }
        public string Label { get; private set; }
        public string Description { get; private set; }
        public string IconPath { get; private set; }

        public EventGroupMappingViewModel EventGroup { get; private set; }
        public bool IsMultiCategorySelection { get; private set; }

        private bool isPresent = false;

        public bool IsPresent
        {
            get { return this.isPresent; }
            // In single-selection mode the value is stored as given; in multi-selection mode the
            // incoming value is ignored and the flag flips, so setting true while already true
            // gives false.
            set
            {
                if (!this.IsMultiCategorySelection)
                {
                    SetProperty(ref this.isPresent, value, "IsPresent");
                    return;
                }

                if (this.isPresent)
                {
                    SetProperty(ref this.isPresent, false, "IsPresent");
                }
                else
                {
                    SetProperty(ref this.isPresent, true, "IsPresent");
                }
                
            }
        }

        /// <summary>
        /// Unlike the IsPresent setter, this never flips the flag, which lets the group sync
        /// presence from its category mask.
        /// </summary>
        public void SetPresence(bool present)
        {
            SetProperty(ref this.isPresent, present, "IsPresent");
        }

        /// <summary>
        /// The group view model assigns this: the group id when only one category may be chosen,
        /// and a fresh GUID for each category otherwise.
        /// </summary>
        public string GroupId { get; set; }

        public CategoryMappingViewModel(Category category, EventGroupMappingViewModel group, bool multiSelection) 
        {
            this.EventGroup = group;
            this.Category = category;
            string label = category.Label;
            this.Label = label;
            // For example, label "A" with description "B" gives "A:\nB".
            this.Description = label + ":\n" + category.Description;
            this.IconPath = category.IconName;
            this.IsMultiCategorySelection = multiSelection;
        }

    }
}
