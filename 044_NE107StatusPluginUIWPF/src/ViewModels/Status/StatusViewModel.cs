using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using HMI.UI.Utils;
using NE107.Business.Configuration;
using NE107.Business.Payload;
using NE107.Business.Payload.Components;
using NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus;
using NE107StatusPlugin.UI.WPF.ViewModels.Utils;

namespace NE107StatusPlugin.UI.WPF.ViewModels.Status
{
    /// <summary>
    /// Class of view model for the detailed status information.
    /// </summary>
    public class StatusViewModel : InfoStatusViewModelBase
    {
        #region Fields
        #region Fields of properties
        private bool isNotInitialState;
        private bool isProblem;
        private bool isNoProblem;
        private string mappingHintLabel;
        private GridLength treeWidth;
        #endregion

        #endregion

        #region Constructors
        /// <summary>
        /// Constructor of class <see cref="StatusViewModel"/>.
        /// </summary>
        /// <param name="config"> The plugin configuration. </param> 
        public StatusViewModel(NE107Config config) : base(config)
        {
            isProblem = false;
            CategoryStatusItems = new ObservableCollection<CategoryStatusViewModel>();

            // Auto lets the first column size to its content until a view sets a fixed width.
            treeWidth = GridLength.Auto;

            textTable = config.TextTable;

            SetLanguage();

            // Attaching registers this instance to receive NotifySuccess callbacks from the state
            // machine.
            StateMachine.Attach(this);
        }
        #endregion

        #region Properties

        #region Own properties

        /// <summary>
        /// Gets the text for current status label.
        /// </summary>
        public string CurrentStatusLabel { get; private set; }

        /// <summary>
        /// Gets the text for detailed information.
        /// </summary>
        public string DetailedStatusLabel { get; private set; }

        /// <summary>
        /// Gets the text for read device label.
        /// </summary>
        public string ReadFromDeviceLabel { get; private set; }

        /// <summary>
        /// Gets the text for event headline.
        /// </summary>
        public string EventHeadline { get; private set; }

        /// <summary>
        /// Gets the text for action headline.
        /// </summary>
        public string ActionHeadline { get; private set; }

        /// <summary>
        /// Gets the value indicating if a status is available.
        /// </summary>
        public bool IsNotInitialState
        {
            // The getter also checks IsOffline, but IsOffline raises its own change notification
            // only, so bindings on this property see the offline part only when isNotInitialState
            // changes.
            get { return isNotInitialState && !IsOffline; }
            private set { SetProperty(ref isNotInitialState, value); }
        }

        /// <summary>
        /// Gets the value indicating if an problem is active.
        /// </summary>
        public bool IsProblem
        {
            get { return isProblem; }
            private set
            {
                // Both backing fields are set here so IsNoProblem always stays the inverse of
                // IsProblem; IsNoProblem has no setter of its own.
                SetProperty(ref isProblem, value);
                SetProperty(ref isNoProblem, !value, "IsNoProblem");
            }
        }

        /// <summary>
        /// Gets the value indicating if no problem is available.
        /// </summary>
        public bool IsNoProblem
        {
            get { return isNoProblem; }
        }


        /// <summary> Text for the mapping hint shown in the detailed info.</summary>
        public string MappingHintLabel
        {
            get { return mappingHintLabel; }
            private set { SetProperty(ref mappingHintLabel, value); }
        }

        /// <summary> The width of the first column in detailed info dialog.</summary>
        public GridLength TreeWidth
        {
            get { return treeWidth; }
            set { SetProperty(ref treeWidth, value); }
        }

        /// <summary>
        /// List of category status.
        /// </summary>
        public ObservableCollection<CategoryStatusViewModel> CategoryStatusItems { get; private set; }
        #endregion

        #endregion

        #region Methods

        /// <summary>
        /// Method of notification if wether <see cref="NE107StatusPlugin"/> successful.
        /// </summary>
        /// <param name="payload">
        /// The payload of <see cref="NE107StatusPlugin"/>.
        /// </param> 
        public override bool NotifySuccess(IPayload payload)
        {
            // Rebuilding the tree touches ObservableCollections bound to the UI, so the whole step
            // runs on the dispatcher thread.
            Application.Current.Dispatcher.InvokeAsync((Action) (() =>
            {
                // The result is used without a null check; the dispatched action fails if parsing
                // yields null.
                var statusInfo = StatusInfo.TryParse(payload);
                var isMappingFixed = false;
                // The tree is rebuilt from scratch on every notification, so earlier selections
                // and expansions are lost.
                CategoryStatusItems.Clear();
                foreach (var raisedCategory in statusInfo.GetRaisedCategories())
                {
                    var raisedEventGroups = statusInfo.GetRaisedGroups(raisedCategory.Id);
                    // Categories with no raised groups get no entry, so CategoryStatusItems.Count
                    // counts only categories that have something to show.
                    if (raisedEventGroups == null || raisedEventGroups.Count == 0)
                        continue;

                    var categoryStatusItem = new CategoryStatusViewModel
                    {
                        StatusView = this,
                        CategoryMaskBit = raisedCategory.MaskBit,
                        StatusItems = new ObservableCollection<IStatusTreeItemViewModel>()
                    };
                    CategoryStatusItems.Add(categoryStatusItem);
                    var categoryViewModel = new CategoryViewModel(raisedCategory.IconName, raisedCategory.Description, raisedCategory.Label);
                    var eventGroups = raisedEventGroups.Where(x => x != null);
                    foreach (var raisedEventGroup in eventGroups)
                    {
                        // The hint is shown when any raised group has MappingFixed false, despite
                        // the local's name.
                        if (!raisedEventGroup.MappingFixed)
                            isMappingFixed = true;

                        var groupViewModel =
                            new EventGroupTreeItemViewModel(
                                new EventGroupViewModel(raisedEventGroup.Id, raisedEventGroup.Label,
                                    raisedEventGroup.Description), categoryViewModel, categoryStatusItem);
                        var raisedEvents = statusInfo.GetRaisedEvents(raisedEventGroup.Id);

                        foreach (var raisedEvent in raisedEvents)
                        {
                            groupViewModel.StatusItems.Add(new EventTreeItemViewModel(
                                new EventViewModel(raisedEvent, raisedEvent.Label, raisedEvent.Description, raisedEvent.Measures),
                                categoryViewModel, categoryStatusItem, groupViewModel));
                        }

                        // The group is added after its events are filled, so it appears with its
                        // children in place.
                        categoryStatusItem.StatusItems.Add(groupViewModel);
                    }
                }

                MappingHintLabel = isMappingFixed ? textTable.GetText(Constants.TextRefMappingHint) : "";

                if (CategoryStatusItems.Count > 0)
                {
                    IsProblem = true;
                    // Selects the first event of the first group in each category, so every
                    // category shows details; categories whose first group has no events are
                    // skipped.
                    CategoryStatusItems.Where(x => x.StatusItems.Count() > 0 && x.StatusItems.First().StatusItems.Count() > 0)
                        .ToList()
                        .ForEach(x => x.StatusItems.First().StatusItems.First().IsSelected = true);
                }
                else
                    IsProblem = false;

                // Cleared before IsNotInitialState is set so that property's getter reports true
                // once its change is raised.
                IsOffline = false;
                IsNotInitialState = true;
            }));

            return true;
        }
        #endregion

        /// <summary>
        /// Method of setting text for labels.
        /// </summary>
        private void SetLanguage()
        {
            CurrentStatusLabel = textTable.GetText(Constants.TextRefCurrentStatus);
            DetailedStatusLabel = textTable.GetText(Constants.TextRefDetailedInfo);
            ReadFromDeviceLabel = textTable.GetText(Constants.TextRefReadFromDevice);
            EventHeadline = textTable.GetText(Constants.TextRefEventDescription);
            ActionHeadline = textTable.GetText(Constants.TextRefEventMeasures);   
        }

        /// <summary>
        /// Method of callback if device connection state changed.
        /// </summary>
        /// <param name="online">
        /// The value indicating if device is connected.
        /// </param> 
        protected override void DeviceConnectionStateChanged(bool online)
        {
            Application.Current.Dispatcher.BeginInvoke((Action)(async () =>
            {
                // if device connected and something changed
                // The message of AlarmEvent may be processed after the message of status info,
                // it would cause the new StatusInfo generated by AlarmEvent change but no notification,
                // so add 7s delay to wait AlarmEvent message processing first.
                // This happens at NE107 reboot.
                if (online)
                {
                    // Awaited on the dispatcher, so the UI stays responsive; an offline event
                    // arriving during these 7 s is handled first, and the run still follows.
                    await System.Threading.Tasks.Task.Delay(7000);
                    config.StateMachine.Run();                    
                }
                else
                {
                    SetOfflineState();
                }
                
            }));
        }

    }
}
