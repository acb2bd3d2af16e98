/*
 * Adapts a HART device's plugin argument list to IHartHmiContract. The constructor wraps
 * context.Arguments in one STRUCT_ConversionEdit_Table_PluginArguments, then validates it. Every
 * property after that reads through that stored instance: it returns one of the instance's
 * argument slots, one of its unit tables, or the instance itself.
 */
using System.Collections.Generic;
using Components.Contract;
using ConversionPlugin.Contract.HART;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using System.Linq;
using VALMERIA;

namespace VALMERIA.HART.FDT12.HMIContract.ConversionPlugin
{
    public class HartHmiContract : IHartHmiContract
    {
        private readonly STRUCT_ConversionEdit_Table_PluginArguments pluginArgs;

        public HartHmiContract(IHmiContractContext context)
        {
            // Offset 0 puts the wrapper's first slot at the first element of context.Arguments.
            this.pluginArgs = new STRUCT_ConversionEdit_Table_PluginArguments(arguments: context.Arguments, environment: context.Environment, offset: 0);
            // This must run after the field is assigned, because it takes the built wrapper
            // together with the raw argument list; nothing from the call is stored.
            new Validation_().Validate_STRUCT_ConversionEdit_Table_PluginArguments(value: this.pluginArgs, args: context.Arguments);
        }

        public int MaxAge => -1;

        public BusType BusType => BusType.HART;

        /// <summary>
        /// The contract ships no resources of its own.
        /// </summary>
        public IHmiContractResourceResolver ResourceResolver => null;

        public IArgument DeviceTag => this.pluginArgs.STRUCT_ConversionEdit_Device_Identification.PAR_lblstTag;

        /// <summary>
        /// Cast is deferred, so AllEnums is read again on every enumeration, and any element not
        /// implementing IMeasurementUnitClass throws only then.
        /// </summary>
        public IEnumerable<IMeasurementUnitClass> SensorUnits => this.pluginArgs.STRUCT_ConversionEdit_Table_UnitTables_Input.AllEnums.Cast<IMeasurementUnitClass>();

        public IEnumerable<IMeasurementUnitClass> OutputUnits => this.pluginArgs.STRUCT_ConversionEdit_Table_UnitTables_Output.AllEnums.Cast<IMeasurementUnitClass>();

        public IArgument CurrentSensorValue => this.pluginArgs.STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter.ParameterForWet_DV2_Value;

        public IArgument CurrentSensorUnit => this.pluginArgs.STRUCT_ConversionEdit_InformationAndWrite_Communication_Parameter.ParameterForWet_DV2_ClassificationAnd;

        /// <summary>
        /// Returns the wrapper itself, so the table view and the other properties share one
        /// instance.
        /// </summary>
        public IHartTable Table => this.pluginArgs;
    }

}
