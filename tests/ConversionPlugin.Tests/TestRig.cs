using System.Collections.Generic;
using System.Linq;
using Common.Translation;
using ConversionPlugin.Business;
using ConversionPlugin.Contract.HART;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.Utils;
using HMI.Runtime.Utils.Infrastructure;
using HmiCore.Tests;

namespace ConversionPlugin.Tests
{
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
        public IEnvironment Environment { get; } = UnitEnvironment();
        public FakeDevice Device { get; } = new FakeDevice();
        public IDeviceAccess DeviceAccess => this.Device;
        public ITextTable TextTable { get; } = Texts();
        public HostType RunningHost => HostType.FDT1;
        public BusType CommunicationBus => BusType.HART;
        public INavigation Navigation { get; set; }
        public IBusiness Business { get; }

        // Unit class, then its units as "$COMBOBOX_UnitCodes_" + name, in key order "0", "1", ...
        private const string UnitSets = "EMF EMF_mV_0 EMF_V_1|Resistance Resistance_Ohm_0 Resistance_kOhm_1|Percent Analytic_percent_0|Analytic Analytic_percent_0 Analytic_pH_0|AngularVelocity AngularVelocity_rpm_0|Conductance Conductance_µS_0 Conductance_S_1 Conductance_mS_2|Conductivity Conductivity_mS/cm_0 Conductivity_µS/cm_1 Conductivity_S/cm_2 Conductivity_mS/m_3|Current Current_mA_0 Current_A_1|Length Length_m_0 Length_cm_1 Length_mm_2 Length_ft_3 Length_in_4 Length_yd_5|Mass Mass_g_0 Mass_kg_1 Mass_lb_2 Mass_oz_3|MassFlow MassFlow_kg/s_0 MassFlow_kg/min_1 MassFlow_lb/s_2 MassFlow_lb/min_3 MassFlow_lb/h_4|MassPerVolume MassPerVolume_kg/m³_|Power Power_W_0 Power_kW_1 Power_MW_2|Pressure Pressure_atm_0 Pressure_bar_1 Pressure_mbar_2 Pressure_Pa_3 Pressure_kPa_4 Pressure_Mpa_5 Pressure_psi_6|Temperature Temperature_°C_0 Temperature_°F_1 Temperature_K_2|Velocity Velocity_m_per_s_0 Velocity_m_per_h_1|Volume Volume_m³_0 Volume_L_1 Volume_HL_2 Volume_in³_3 Volume_ft³_4 Volume_gal_5 Volume_cl_6 Volume_ml_7|VolumeFlow VolumeFlow_m³/s_0 VolumeFlow_m³/min_1 VolumeFlow_m³/h_2 VolumeFlow_ft³/min_3 VolumeFlow_ft³/s_4 VolumeFlow_gal/s_5 VolumeFlow_gal/min_6";

        /// <summary>
        /// The host environment as the DTM gives it: an information set per unit class, each unit
        /// with the name that 041's validation expects; a unit's Value (its code) is the name's
        /// last part.
        /// </summary>
        public static FakeEnvironment UnitEnvironment()
        {
            var environment = new FakeEnvironment();
            foreach (string[] units in UnitSets.Split('|').Select(set => set.Split(' ')))
            {
                environment.InformationSets[units[0]] = Enumerable.Range(1, units.Length - 1).ToDictionary(i => (i - 1).ToString(), i => (IDictionary<string, string>)new Dictionary<string, string>
                {
                    ["Name"] = "$COMBOBOX_UnitCodes_" + units[i],
                    ["Value"] = units[i],
                });
            }

            return environment;
        }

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
