using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using HMI.UI.Utils;
using NE107.Business.Configuration;
using NE107.Business.Payload;
using NE107.Business.Payload.Components;

namespace NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus
{
    /// <summary>
    /// Class of <see cref="InfoStatusViewModel"/>.
    /// </summary>
    public class InfoStatusViewModel : InfoStatusViewModelBase
    {
        #region Fields
        private DelegateCommand selectMeasurementItemCommand;
        private DelegateCommand clickCommand;
        #endregion

        #region Constructor    
        /// <summary>
        /// Constructor of class <see cref="InfoStatusViewModel"/>.
        /// </summary>
        /// <param name="config"> The plugin configuration. </param>
        public InfoStatusViewModel(NE107Config config) : base(config)
        {
            StateMachine.Attach(this);
        }

        protected override void InitializeMeasurementVisualization()
        {
            // Called from the base constructor, before this class's constructor body runs, so it
            // must not rely on anything set there.
            MeasurementItems = new ObservableCollection<MenuItem>();
            clickCommand = new DelegateCommand(OnClick);
            selectMeasurementItemCommand = new DelegateCommand(OnMeasurementItemSelected, CanSelectMeasurementItem);
            var index = 0;
            // The menu index matches the position in MeasurementValueNames and therefore in
            // args.AvailableMeasurements.
            foreach (var valueName in MeasurementValueNames)
            {
                MeasurementItems.Add(new MenuItem
                {
                    Header = valueName,
                    Command = SelectMeasurementItemCommand,
                    CommandParameter = index,
                    IsCheckable = true,
                    IsChecked = index == MeasurementValueIndex
                });
                index++;
            }
        }
        #endregion

        #region Properties

        #region Own properties

        /// <summary>
        /// Gets The <see cref="ICommand"/> for selecting measurement item.
        /// </summary>
        public ICommand SelectMeasurementItemCommand
        {
            get { return selectMeasurementItemCommand; }
        }

        /// <summary>
        /// Gets Collection with the items to selection the measurement item type.
        /// </summary>
        public ObservableCollection<MenuItem> MeasurementItems { get; private set; }

        /// <summary>
        /// Gets the <see cref="ICommand"/> for click.
        /// </summary>
        public ICommand ClickCommand
        {
            get { return clickCommand; }
        }
        #endregion

        #endregion


        #region Methods

        /// <summary>
        /// Method of handling the click.
        /// </summary>
        /// <param name="obj"> Unused <see cref="object"/>.</param>
        private void OnClick(object obj)
        {
            StateMachine.Run();
        }

        /// <summary>
        /// Method of notification if wether <see cref="NE107StatusPlugin"/> successful.
        /// </summary>
        /// <param name="payload"> The payload of <see cref="NE107StatusPlugin"/>. </param>       
        public override bool NotifySuccess(IPayload payload)
        {
            var statusInfo = StatusInfo.TryParse(payload);

            // A payload that does not parse is reported as unhandled and leaves the display
            // unchanged.
            if (statusInfo == null)
            {
                return false;
            }

            Application.Current.Dispatcher.BeginInvoke((Action) (() =>
            {
                // The label fields come from config.StatusInfo, while the value text comes from
                // the parsed payload.
                var raisedCategory = config.StatusInfo.GetRaisedCategories()?.FirstOrDefault();

                if (raisedCategory != null)
                {
                    var raisedEventGroup = config.StatusInfo.GetRaisedGroups()?.FirstOrDefault();
                    // DeviceOK is set before UpdateStatusInfo, which chooses icon and label
                    // visibility from it.
                    DeviceOK = false;
                    StatusIconPath = raisedCategory.IconName;
                    CategoryLabel = raisedCategory.Label;
                    DetailsLabel = raisedEventGroup?.Label;
                }
                else
                {
                    DeviceOK = true;
                }
                // The state machine status may have changed, so menu items are asked to re-query
                // CanSelectMeasurementItem.
                selectMeasurementItemCommand.RaiseCanExecuteChanged();
                UpdateStatusInfo(statusInfo);
            }));

            return true;
        }

        /// <summary>
        /// Method of handling the selection of the measurement item.
        /// </summary>
        /// <param name="obj"> The selectd item as <see cref="object"/>. </param>       
        private void OnMeasurementItemSelected(object obj)
        {
            if (obj == null)
            {
                return;
            }
            // A non-int parameter falls back to index 0.
            var selectedIndex = obj as int? ?? 0;
            foreach (var menuItem in MeasurementItems)
            {
                if (selectedIndex == (int) menuItem.CommandParameter)
                {
                    menuItem.IsChecked = true;
                }
                else
                {
                    menuItem.IsChecked = false;
                }
            }
            // The new index is stored before the run, so the next payload formats the chosen
            // measurement.
            args.SelectedMeasurementIndex.SetValueFromInt(selectedIndex);
            config.StateMachine.Run();
        }

        /// <summary>
        /// Method of handling selection for selecting the measurement item.
        /// </summary>
        /// <param name="obj"> Unused <see cref="object"/>. </param>       
        bool CanSelectMeasurementItem(object obj)
        {
            return CanSelectMeasurementItem();
        }

        protected override void DeviceConnectionStateChanged(bool online)
        {
            Application.Current.Dispatcher.BeginInvoke((Action)(() =>
            {
                if (online)
                {
                    config.StateMachine.Run();
                }
                else
                {
                    SetOfflineState();
                }
            }));

        }
        #endregion
    }
}
