/*
 * Wraps one event group for the mapping editor. It builds a view model for each event, skipping
 * events without extended indices when extended bits are required. It also builds a fresh copy of
 * each category view model for this group, marked present from the group's CategoryMask.
 * UpdateCategoryMask writes a category change into that mask, UpdateCategoryMapping reads presence
 * back from it, and UpdateSingleEvents refreshes the event view models.
 */
using System;
using System.Collections.Generic;
using NE107.Business.Payload.Components;
using NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus;

namespace NE107StatusPlugin.UI.WPF.ViewModels.Mapping
{
    public class EventGroupMappingViewModel : EventGroupViewModel
    {
        private CategoryMappingViewModel selectedCategory;

        public EventGroup EventGroup { get; private set; }
        public List<CategoryMappingViewModel> GroupCategories { get; private set; }
        public List<EventViewModel> SingleEvents { get; private set; }

        public bool IsCategorySelectionEnabled { get; private set; }
        public bool IsCategorySelectable { get; set; }
        
        /// <summary>
        /// The setter raises SelectedCategory every time, even when the value has not changed.
        /// </summary>
        public CategoryMappingViewModel SelectedCategory {
            get
            {
                return this.selectedCategory;
            }
            set
            {
                this.selectedCategory = value;
                RaisePropertyChanged("SelectedCategory");
            }
        }

        public EventGroupMappingViewModel(EventGroup eventGroup, List<CategoryMappingViewModel> categories, bool multipleCategories, bool extendedBitsRequired)
        {
            this.EventGroup = eventGroup;

            this.Id = eventGroup.Id;
            this.Name = eventGroup.Label;
            this.Description = eventGroup.Description;

            this.SingleEvents = new List<EventViewModel>();
            IEnumerable<Event> events = eventGroup.GetAllEvents();
            foreach (Event evt in events)
            {
                // When extended bits are required, an event whose ExtendedBitIndex or
                // ExtendedParameterIndex is 0 is left out.
                if (extendedBitsRequired && (evt.ExtendedBitIndex == 0 || evt.ExtendedParameterIndex == 0))
                    continue;

                EventViewModel evtModel = new EventViewModel(evt);
                this.SingleEvents.Add(evtModel);
            }

            // A group with MappingFixed set does not allow category selection.
            this.IsCategorySelectionEnabled = !eventGroup.MappingFixed;

            this.GroupCategories = new List<CategoryMappingViewModel>();
            // With null categories, GroupCategories stays empty and no GroupId is assigned.
            if (categories == null)
                return;
            foreach (CategoryMappingViewModel categoryModel in categories)
            {
                // Any shared bit counts as present here; for example, group mask 0b0110 and
                // category mask 0b0010 give 0b0010, which is nonzero, so the category is present.
                bool present = (eventGroup.CategoryMask & categoryModel.Category.Mask) == 0 ? false : true;

                if (present)
                {
                    // We create a new copy of the CategoryMappingViewModel and we mark it as present, if we do not do this the UI update will behave wrongly.
                    // We have the same category present multiple times with different states but the UI does not know about that, it knows just about the viewmodel instance
                    var vm = new CategoryMappingViewModel(categoryModel.Category, this, multipleCategories) { IsPresent = true };
                    this.GroupCategories.Add(vm);
                }
                else
                {
                    CategoryMappingViewModel vm = new CategoryMappingViewModel(categoryModel.Category, this, multipleCategories);
                    this.GroupCategories.Add(vm);
                }
            }

            // In single-selection mode every category shares the group id; otherwise each category
            // gets its own new GUID.
            if (!multipleCategories)
            {
                this.GroupCategories.ForEach(x => x.GroupId = eventGroup.Id.ToString());
                return;
            }

            this.GroupCategories.ForEach(x => x.GroupId = Guid.NewGuid().ToString());
        }

        public void UpdateCategoryMapping()
        {
            // Without categories or a group there is no mask to read, so the method does nothing.
            if (this.GroupCategories == null || this.EventGroup == null)
                return;

            foreach (CategoryMappingViewModel categoryModel in this.GroupCategories)
            {
                // Here every bit of the category mask must be set; for example, category 0b0011
                // with group mask 0b0010 counts as present in the constructor but not here.
                bool present = (EventGroup.CategoryMask & categoryModel.Category.Mask) == categoryModel.Category.Mask ? true : false;
                categoryModel.SetPresence(present);
            }
        }

        public void UpdateSingleEvents()
        {
            if (this.SingleEvents == null || this.SingleEvents.Count == 0)
                return;

            foreach (EventViewModel model in this.SingleEvents)
            {
                model.Refresh();
            }
        }

        /// <summary>
        /// Setting ORs in the category bits, and clearing removes them; for example, mask 0b0101
        /// with category 0b0100 cleared gives 0b0001.
        /// </summary>
        public void UpdateCategoryMask(Category category, bool isCategoryPresent)
        {
            if (isCategoryPresent)
            {
                this.EventGroup.CategoryMask = this.EventGroup.CategoryMask | category.Mask;
                return;
            }
            this.EventGroup.CategoryMask = this.EventGroup.CategoryMask & ~category.Mask;
        }
    }
}
