/*
 * Lets the user read and change the device's table units. OnEnter asks an online device for the
 * units, and the answer is passed through the UI dispatcher, where it selects them in the shared
 * selectors or shows a device error. WriteUnitsCommand sends the selected units and is enabled
 * only while the device is online and not busy. BusyChanged makes the command re-evaluate that, so
 * Close must be called to detach the handler.
 */
using System.Windows.Controls;
using ConversionPlugin.Business;
using HMI.UI.Utils;

namespace ConversionPlugin.UI.WPF.ViewsModels.Steps
{
    /// <summary>
    /// Second page (dry calibration only): the table's sensor and output units. Entering it reads
    /// the units from the device into the selectors; WriteUnitsCommand writes the selected ones.
    /// </summary>
    public class UnitsWizardPageModel : WizardPageModel
    {
        public UnitsWizardPageModel(UserControl content, IBusiness business, MeasurementUnitClassesViewModel sensorUnitClasses, MeasurementUnitClassesViewModel outputUnitClasses)
            : base(content, business, sensorUnitClasses, outputUnitClasses)
        {
            this.WriteUnitsCommand = new DelegateCommand(this.WriteUnits, o => this.business.Device.IsOnline() && !this.business.Device.IsBusy());
            this.business.Device.BusyChanged += this.Device_BusyChanged;
        }

        public DelegateCommand WriteUnitsCommand { get; private set; }

        public override void OnEnter()
        {
            if (this.business.Device.IsOnline())
            {
                // Offline, nothing is read and the selectors keep their current choice.
                this.business.Device.ReadTableUnitsAsync(this.ReadTableUnitsCompleted, false);
            }
        }

        public override void Close()
        {
            // Removes the handler added in the constructor, so the device no longer holds a
            // reference to this page.
            this.business.Device.BusyChanged -= this.Device_BusyChanged;
        }

        private void ReadTableUnitsCompleted(bool successfull, ITableUnits units)
        {
            this.UIDispatcher.BeginInvoke(() =>
            {
                if (successfull)
                {
                    this.SensorUnitClasses.Select(units.SensorValue);
                    this.OutputUnitClasses.Select(units.OutputValue);
                }
                else
                {
                    this.Notification.Show(NotificationType.DeviceError);
                }
            });
        }

        private void WriteUnits(object param)
        {
            // With no class or unit selected, the chain yields null and that null is sent as the
            // value.
            var units = new TableUnits
            {
                SensorValue = this.SensorUnitClasses.SelectedUnitClass?.SelectedUnit?.Unit.Value,
                OutputValue = this.OutputUnitClasses.SelectedUnitClass?.SelectedUnit?.Unit.Value
            };
            this.business.Device.WriteTableUnitsAsync(units, this.WriteTableUnitsCompleted);
        }

        private void WriteTableUnitsCompleted(bool successfull)
        {
            if (!successfull)
            {
                // Success shows nothing; only a failure reaches the notification, and it does so
                // on the UI thread.
                this.UIDispatcher.BeginInvoke(() => this.Notification.Show(NotificationType.DeviceError));
            }
        }

        private void Device_BusyChanged(bool busy)
        {
            // Posted to the UI thread, where the bound buttons query CanExecute again.
            this.UIDispatcher.BeginInvoke(() => this.WriteUnitsCommand.RaiseCanExecuteChanged());
        }
    }
}
