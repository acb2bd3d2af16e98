using System;
using System.Windows.Forms;
using HMI.Core.Infrastructure.Interfaces;
using Simulation.Business;
using Simulation.Business.Interfaces;
using System.ComponentModel;

namespace Simulation.UI.WinForms.ViewModels
{
    /// <summary>
    /// Base ViewModel for all Profibus ViewModels
    /// </summary>
    public abstract class ProfibusBaseViewModel : INotifyPropertyChanged
    {
        #region Constants
        /// <summary>
        /// Key used to lookup the Simulation Header in text table
        /// </summary>
        protected const string KeySimulation = "Simulation.Profibus.Simulation";

        /// <summary>
        /// Key used to lookup the error string "Unable to read simulation values"
        /// </summary>
        protected const string KeyUnableToReadSimulationValues = "Simulation.Profibus.UnableToReadSimulationValues";

        /// <summary>
        /// Key used to lookup the error string "Unable to write simulation values"
        /// </summary>
        protected const string KeyUnableToWriteSimulationValues = "Simulation.Profibus.UnableToWriteSimulationValues";

        /// <summary>
        /// Key used to lookup the error string "Can not write simulation values"
        /// </summary>
        protected const string KeyCannotWriteSimulationValues = "Simulation.Profibus.CannotWriteSimulationValues";

        #endregion Constants

        #region Fields
        /// <summary>
        /// Object implementing the profibus business layer application programming interface.
        /// </summary>
        protected IProfibusBL business;

        /// <summary>
        /// Object used to translate from LanguageIDs to human readable text in current language.
        /// </summary>
        protected ITextTable textTable;

        /// <summary>
        /// The environment.
        /// </summary>
        protected IEnvironment env;
        #endregion Fields

        #region properties
        /// <summary>
        /// Gets or sets the simulation data.
        /// </summary>
        /// <value>
        /// The simulation data.
        /// </value>
        public abstract ProfibusSimulationData SimulationData { get; protected set; }

        /// <summary>
        /// Gets the control.
        /// </summary>
        /// <value>
        /// The control.
        /// </value>
        public UserControl Control { get; protected set; }
        #endregion properties

        #region Events
        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        #endregion Events

        #region Methods
        /// <summary>
        /// To be called to raise the PropertyChanged event for a single property.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        protected void RaisePropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// To be overridden by support inhertance. All properties in inheriting ViewModels should be listed here,
        /// such that their changed events will be triggered by ReadSimulationData.
        /// </summary>
        protected abstract void RaiseAllViewModelPropertiesChanged();

        /// <summary>
        /// Creates the profibus simulation values.
        /// </summary>
        /// <returns>The profibus simulation values.</returns>
        protected abstract ProfibusSimulationValues CreateProfibusSimulationValues();

        /// <summary>
        /// Enables or disables all UI elements in the UI.
        /// Used to disable all UI elements while a read or a write operation is in progress.
        /// </summary>
        /// <param name="enable">if set to <c>true</c> [enable].</param>
        protected abstract void EnableUI(bool enable);

        /// <summary>
        /// Initializes a new instance of the <see cref="ProfibusBaseViewModel" /> class.
        /// </summary>
        /// <param name="business">The business.</param>
        /// <param name="txtTable">The text table.</param>
        /// <param name="env">The env.</param>
        /// <param name="uc">The uc.</param>
        public ProfibusBaseViewModel(IProfibusBL business, ITextTable txtTable, IEnvironment env, UserControl uc)
        {
            // Control must not be null and must be the control hosting the bound UI. Every
            // callback and ReadSimulationData marshal through it and check its handle.
            this.business = business;
            this.textTable = txtTable;
            this.env = env;
            this.Control = uc;
        }

        /// <summary>
        /// Handler for when the business layer has completed a write simulation values operation.
        /// Completed doesn't imply successful completion - it's the overall operation that has completed (regardsless of operationSucceeded).
        /// </summary>
        /// <param name="operationSucceeded">if set to <c>true</c> the write operation succeeded.</param>
        private void OnWriteDone(bool operationSucceeded)
        {
            // The callback from the business layer will come in on a different execution thread
            // Therefore we have to change the execution execution to the same execution thread as the GUI belongs to. 
            // This is done by using background and creating a delegate to the method to be called.
            if (this.Control.InvokeRequired && this.Control.IsHandleCreated)
            {
                // Results are handled only when the callback arrives off the UI thread and the
                // control has a handle. A callback on the UI thread, or before the handle exists,
                // is not handled. After a successful write the UI is not re-enabled here: the
                // follow-up read disables it and OnReadDone enables it, so the shown values are
                // the ones actually read back.
                this.Control.BeginInvoke(
                    (MethodInvoker)
                    delegate
                    {
                        // Write to ProcessData succeeded    
                        if (operationSucceeded)
                        {
                            // get all values from procesdata to ensure that there are always same values in GUI as in ProcessData
                            this.ReadSimulationData();
                        }
                        else
                        {
                            // No read follows a failed write, so the UI has to be re-enabled here
                            // or it would stay locked.
                            GlobalMethods.ShowMessage(this.env,
                                                               this.textTable.GetText(KeyUnableToWriteSimulationValues,
                                                                                      string.Empty),
                                                               this.textTable.GetText(KeySimulation,
                                                                                      string.Empty),
                                                               ShowMessageDialogButtons.OK,
                                                               ShowMessageDialogIcon.Error,
                                                               ShowMessageDialogDefaultButton.Button1);

                            EnableUI(true);
                        }
                    });
            }
        }

        /// <summary>
        /// Handler for when the business layer has completed a read simulation data operation.
        /// Completed doesn't imply successful completion - it's the overall operation that has completed (regardsless of operationSucceeded).
        /// </summary>
        /// <param name="operationSucceeded">if set to <c>true</c> the read operation succeeded.</param>
        /// <param name="simulationData">The simulation data which has been read.</param>
        private void OnReadDone(bool operationSucceeded, ProfibusSimulationData simulationData)
        {
            // The callback from the business layer will come in on a different execution thread
            // Therefore we have to change the execution execution to the same execution thread as the GUI belongs to. 
            // This is done by using background and creating a delegate to the method to be called.
            if (this.Control.InvokeRequired && this.Control.IsHandleCreated)
            {
                this.Control.BeginInvoke(
                    (MethodInvoker)
                    delegate
                    {
                        if (operationSucceeded)
                        {
                            // The new data set is stored before the change notifications, so
                            // refreshed bindings read the new values. On failure the previous
                            // SimulationData is kept.
                            this.SimulationData = simulationData;

                            EnableUI(true);

                            this.RaiseAllViewModelPropertiesChanged();
                        }
                        else
                        {
                            GlobalMethods.ShowMessage(this.env, this.textTable.GetText(KeyUnableToReadSimulationValues, string.Empty),
                                    this.textTable.GetText(KeySimulation,string.Empty),
                                    ShowMessageDialogButtons.OK,
                                    ShowMessageDialogIcon.Error,
                                    ShowMessageDialogDefaultButton.Button1);

                            this.EnableUI(true);
                        }
                    });
            }
        }

        /// <summary>
        /// Determines whether the provided data is acceptable, and therefore can be written to the business layer.
        /// <returns><c>true</c> if data is valid; otherwise, <c>false</c>.</returns>
        /// </summary>
        /// <param name="simulationValues">The simulation values.</param>
        protected virtual bool CanWriteData(ProfibusSimulationValues simulationValues)
        {
            // Only these two values are checked, and only for NaN. Infinities and any other
            // out-of-range numbers pass on to the business layer.
            return !Double.IsNaN(simulationValues.simulationValue) && !Double.IsNaN(simulationValues.fboutValue);
        }

        /// <summary>
        /// Method which triggers read of simulation data.
        /// </summary>
        protected void ReadSimulationData()
        {
            // OnReadDone handles an answer only through the control's window, so a read asked
            // for before the host has shown the control starts once the control has loaded (Mono
            // raises Load while the window is still being created, when InvokeRequired is false).
            if (!this.Control.IsHandleCreated)
            {
                EventHandler loaded = null;
                loaded = delegate
                {
                    this.Control.Load -= loaded;
                    this.Control.BeginInvoke((MethodInvoker)this.ReadSimulationData);
                };
                this.Control.Load += loaded;
                return;
            }

            // This can be called from either thread. On the UI thread the disable runs at once.
            // Otherwise it is queued with BeginInvoke before the read starts, so it runs ahead of
            // the enable that OnReadDone queues.
            if (!this.Control.InvokeRequired)
            {
                this.EnableUI(false);
            }
            else if (this.Control.IsHandleCreated)
            {
                this.Control.BeginInvoke((MethodInvoker)delegate
                {
                    this.EnableUI(false);
                });
            }

            // Call business layer to read simulation data
            this.business.ReadSimulationData(OnReadDone);
        }

        /// <summary>
        /// Method which triggers write of simulation values
        /// </summary>
        protected void WriteSimulationValues()
        {
            // Values are built and checked before the UI is locked. An invalid set shows a
            // message, writes nothing and leaves the UI enabled.
            ProfibusSimulationValues simulationValues = CreateProfibusSimulationValues();

            if (CanWriteData(simulationValues))
            {
                // The UI is locked before the call so no further edit or write starts while this
                // one is pending. OnWriteDone, or the read it triggers, unlocks it.
                this.EnableUI(false);

                // Call business layer to write simulation values
                this.business.WriteSimulationValues(simulationValues, this.OnWriteDone);
            }
            else
            {
                GlobalMethods.ShowMessage(this.env, this.textTable.GetText(KeyCannotWriteSimulationValues, string.Empty),
                    this.textTable.GetText(KeySimulation, string.Empty),
                    ShowMessageDialogButtons.OK,
                    ShowMessageDialogIcon.Error,
                    ShowMessageDialogDefaultButton.Button1);
            }
        }
        #endregion Methods
    }
}
