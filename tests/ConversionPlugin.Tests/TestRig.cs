using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Common.Translation;
using ConversionPlugin.Business;
using ConversionPlugin.Contract.HART;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.Utils;
using HMI.Runtime.Utils.Infrastructure;

namespace ConversionPlugin.Tests
{
    /// <summary>
    /// Test double of a HART device: values by CommunicationId, answered with Answer at once, or,
    /// while Hold is set, when Release is called.
    /// </summary>
    internal class FakeDevice : IDeviceAccess, IOnlineAccess, IOfflineAccess, IDeviceConnectionState, IDeviceCommunication
    {
        public Dictionary<string, string> Values = new Dictionary<string, string>();
        public RequestStatus Answer = RequestStatus.Success;
        public bool Hold;
        private readonly Queue<Action> held = new Queue<Action>();

        public bool Online { get; set; } = true;
        public IOfflineAccess OfflineAccess => this;
        public IOnlineAccess OnlineAccess => this;
        public IDeviceInfo DeviceInfo => null;
        public IDeviceConnectionState ConnectionState => this;
        public IDeviceCommunication DeviceCommunication => this;

        public event EventHandler<DeviceConnectionStateChangedEventArgs> DeviceConnectionStateChaged { add { } remove { } }
        public event EventHandler<DataModelUpdatedEventArgs> DataModelUpdatedFromExternalSource { add { } remove { } }
        public event EventHandler<PluginEventArgs> StagedTransactionsChanged { add { } remove { } }
        public event EventHandler<PluginEventArgs> CommunicationStarted { add { } remove { } }
        public event EventHandler<PluginEventArgs> CommunicationEnded { add { } remove { } }

        public void ReadAsync(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback, int maxAge, string pluginId = null)
        {
            var results = argumentsToRead.Select(a => new ArgumentResult(a.CommunicationId,
                new DataValue(this.Values.TryGetValue(a.CommunicationId, out string v) ? v : null), v != null, a.Label)).ToList();
            this.Reply(() => operationCompletedCallback(results, this.Answer));
        }

        public void WriteAsync(IEnumerable<IArgument> argumentsToWrite, WriteRequestCompleted operationCompletedCallback, string pluginId = null)
        {
            if (this.Answer == RequestStatus.Success)
            {
                foreach (IArgument argument in argumentsToWrite)
                {
                    this.Values[argument.CommunicationId] = argument.Value;
                }
            }

            this.Reply(() => operationCompletedCallback(new ArgumentResult[0], this.Answer));
        }

        public void Release()
        {
            while (this.held.Count > 0)
            {
                this.held.Dequeue()();
            }
        }

        private void Reply(Action answer)
        {
            if (this.Hold)
            {
                this.held.Enqueue(answer);
            }
            else
            {
                answer();
            }
        }

        public void WriteDataToDataModel(IEnumerable<IArgument> updatedArguments) => throw new NotSupportedException();
        public void ReadDataFromDataModel(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback) => throw new NotSupportedException();
        public void StageWrite(IEnumerable<IArgument> argumentsToWrite, WriteRequestCompleted operationCompletedCallback, string pluginId, StagingOptions stagingOptions) => throw new NotSupportedException();
        public void CommitStagedTransactions(string pluginId) => throw new NotSupportedException();
        public void DiscardTransactions(string pluginId, bool allowNotifications = true) => throw new NotSupportedException();
        public int GetStagedTransactionsCount(string pluginId) => throw new NotSupportedException();
        public int GetPendingTransactionsCount(string pluginId) => throw new NotSupportedException();
        public Guid CreateSubscription(IEnumerable<IArgument> monitoredArguments, SubscriptionDataChanged subscriptionCallback, int fastestUpdateRate, bool notifyOnDataChange = true) => throw new NotSupportedException();
        public void CancelSubscription(Guid subscriptionId) => throw new NotSupportedException();
        public void OnDeviceDisconnected() => throw new NotSupportedException();
    }

    /// <summary>
    /// The host environment as the DTM gives it: an information set per unit class, each unit with
    /// the name that 041's validation expects; a unit's Value (its code) is the name's last part.
    /// </summary>
    internal class FakeEnvironment : IEnvironment
    {
        // Unit class, then its units as "$COMBOBOX_UnitCodes_" + name, in key order "0", "1", ...
        private const string UnitSets = "EMF EMF_mV_0 EMF_V_1|Resistance Resistance_Ohm_0 Resistance_kOhm_1|Percent Analytic_percent_0|Analytic Analytic_percent_0 Analytic_pH_0|AngularVelocity AngularVelocity_rpm_0|Conductance Conductance_µS_0 Conductance_S_1 Conductance_mS_2|Conductivity Conductivity_mS/cm_0 Conductivity_µS/cm_1 Conductivity_S/cm_2 Conductivity_mS/m_3|Current Current_mA_0 Current_A_1|Length Length_m_0 Length_cm_1 Length_mm_2 Length_ft_3 Length_in_4 Length_yd_5|Mass Mass_g_0 Mass_kg_1 Mass_lb_2 Mass_oz_3|MassFlow MassFlow_kg/s_0 MassFlow_kg/min_1 MassFlow_lb/s_2 MassFlow_lb/min_3 MassFlow_lb/h_4|MassPerVolume MassPerVolume_kg/m³_|Power Power_W_0 Power_kW_1 Power_MW_2|Pressure Pressure_atm_0 Pressure_bar_1 Pressure_mbar_2 Pressure_Pa_3 Pressure_kPa_4 Pressure_Mpa_5 Pressure_psi_6|Temperature Temperature_°C_0 Temperature_°F_1 Temperature_K_2|Velocity Velocity_m_per_s_0 Velocity_m_per_h_1|Volume Volume_m³_0 Volume_L_1 Volume_HL_2 Volume_in³_3 Volume_ft³_4 Volume_gal_5 Volume_cl_6 Volume_ml_7|VolumeFlow VolumeFlow_m³/s_0 VolumeFlow_m³/min_1 VolumeFlow_m³/h_2 VolumeFlow_ft³/min_3 VolumeFlow_ft³/s_4 VolumeFlow_gal/s_5 VolumeFlow_gal/min_6";

        public IDictionary<string, IDictionary<string, string>> GetInformationSet(string key)
        {
            string[] units = UnitSets.Split('|').Select(set => set.Split(' ')).First(set => set[0] == key).Skip(1).ToArray();
            return Enumerable.Range(0, units.Length).ToDictionary(i => i.ToString(), i => (IDictionary<string, string>)new Dictionary<string, string>
            {
                ["Name"] = "$COMBOBOX_UnitCodes_" + units[i],
                ["Value"] = units[i],
            });
        }

        public string AppPath => null;
        public string AppDataPath => null;
        public string SystemTag => null;
        public string Language => "eng";
        public CultureInfo Culture => CultureInfo.InvariantCulture;
        public string SettingsPath => null;
        public string VersionInformationName => null;
        public void TraceMessage(Severity severity, string message) { }
        public List<NameValuePair> LoadSettings() => throw new NotSupportedException();
        public bool SaveSettings(List<NameValuePair> settings) => throw new NotSupportedException();
        public ShowMessageDialogResult ShowMessage(string message, string caption, ShowMessageDialogButtons buttons, ShowMessageDialogIcon icon, ShowMessageDialogDefaultButton defaultButton) => throw new NotSupportedException();
    }

    /// <summary>
    /// The plug-in's context as the FDT1 runtime builds it: the function's flat argument list in
    /// the layout of 041's contract, the contract that HmiContractProvider finds for
    /// IHartHmiContract, and the business that the plug-in creates from it.
    /// </summary>
    internal class Rig : IContext
    {
        public const string ContractAssembly = "VALMERIA.HART.FDT12.HMIContract";

        public Rig()
        {
            this.HmiContract = new HmiContractProvider().GetContract(typeof(IHartHmiContract),
                new HmiContractContext(this.Arguments, this.Environment, this.TextTable), ContractAssembly);
            this.Business = BusinessFactory.CreateBusiness(this);
        }

        public IArgument[] Arguments { get; } = BuildArguments();
        public IHmiContract HmiContract { get; set; }
        public IEnvironment Environment { get; } = new FakeEnvironment();
        public FakeDevice Device { get; } = new FakeDevice();
        public IDeviceAccess DeviceAccess => this.Device;
        public ITextTable TextTable { get; } = Texts();
        public HostType RunningHost => HostType.FDT1;
        public BusType CommunicationBus => BusType.HART;
        public INavigation Navigation { get; set; }
        public IBusiness Business { get; }

        /// <summary>
        /// The plug-in's text table, loaded from its assembly as UIPluginBase does.
        /// </summary>
        public static ITextTable Texts() => new TextTable("eng", AssemblyResourcesResolver.GetAssemblyStreamResources("ConversionPlugin.UI.WPF"));

        /// <summary>
        /// Input units (marker, EMF, Resistance, Percent), output units (marker, 17 classes), table
        /// entries (marker, 50 raw/adjusted pairs, EntryId), communication block (marker, 18
        /// parameters, ids 371...668), special block (marker, table-valid flag 374), device block
        /// (marker, tag 1). A parameter's CommunicationId is its id.
        /// </summary>
        public static IArgument[] BuildArguments()
        {
            var args = new List<IArgument>();
            void Marker(string name) => args.Add(new ValueArgument(name, null, name));
            void Parameter(string id) => args.Add(new ValueArgument(id, id, null));
            void UnitClass(string name) => args.Add(new ValueArgument(name, null, name));

            Marker("INPUT_UNIT_START");
            "EMF Resistance Percent".Split(' ').ToList().ForEach(UnitClass);
            Marker("OUTPUT_UNIT_START");
            "Analytic AngularVelocity Conductance Conductivity Current EMF Length Mass MassFlow MassPerVolume Power Pressure Resistance Temperature Velocity Volume VolumeFlow".Split(' ').ToList().ForEach(UnitClass);
            Marker("COM_READ_START");
            Enumerable.Range(0, 100).ToList().ForEach(i => Parameter(EntryId(i)));
            Marker("COM_INFORMATION_AND_WRITE_START");
            "371 373 375 376 378 377 379 386 387 388 380 385 391 392 508 534 535 668".Split(' ').ToList().ForEach(Parameter);
            Marker("COM_SPECIAL_START");
            Parameter("374");
            Marker("DEVICE_START");
            Parameter("1");
            args.Last().Value = "TANK-01";
            return args.ToArray();
        }

        /// <summary>
        /// Id of the i-th value of the pairs: pair n at 10003 + 4n (raw) and one higher (adjusted).
        /// </summary>
        public static string EntryId(int i) => (10003 + 4 * (i / 2) + i % 2).ToString();

        /// <summary>
        /// A table in the device: entry count, units, flags and the pairs.
        /// </summary>
        public void DeviceHoldsTable(string sensorUnit, string outputUnit, params double[] pairs)
        {
            this.Device.Values["373"] = (pairs.Length / 2).ToString();
            this.Device.Values["386"] = sensorUnit;
            this.Device.Values["387"] = outputUnit;
            this.Device.Values["374"] = "1";
            this.Device.Values["668"] = "1";
            for (int i = 0; i < pairs.Length; i++)
            {
                this.Device.Values[EntryId(i)] = pairs[i].ToString();
            }
        }
    }
}
