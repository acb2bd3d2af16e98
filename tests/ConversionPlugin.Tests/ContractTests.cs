/*
 * Checks that the contract provider picks HartHmiContract for IHartHmiContract over Rig's flat
 * argument list, and how that contract maps argument ids to its table, unit and sensor members. A
 * list with one argument removed and one foreign argument appended fails the contract's
 * validation.
 */
using System.Linq;
using ConversionPlugin.Contract.HART;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.ContractGeneration;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.Utils;
using HMI.Runtime.Utils.Infrastructure;
using VALMERIA.HART.FDT12.HMIContract.ConversionPlugin;
using Xunit;

namespace ConversionPlugin.Tests
{
    /// <summary>
    /// 041's HART contract over the flat argument list that the DTM's function hands in.
    /// </summary>
    public class ContractTests
    {
        [Fact]
        public void Contract_IsFoundForTheHartPlugin_AndMapsTheFlatArguments()
        {
            var contract = (IHartHmiContract)new Rig().HmiContract;

            Assert.IsType<HartHmiContract>(contract);
            Assert.Equal("TANK-01", contract.DeviceTag.Value);
            Assert.Equal(new[] { "EMF", "Resistance", "Percent" }, contract.SensorUnits.Select(c => c.Name));
            Assert.Equal(17, contract.OutputUnits.Count());
            Assert.Equal(50, contract.Table.MaxEntryCount);
            Assert.Equal(new[] { "386", "387", "374", "668", "534" },
                new[] { contract.Table.SensorUnit, contract.Table.OutputUnit, contract.Table.IsValid, contract.Table.IsActive, contract.CurrentSensorValue }.Select(a => a.Id));
            // The last writing entry uses ids 10199 and 10200, one id each for its sensor and
            // output value.
            Assert.Equal(new[] { "10199", "10200" }, new[] { contract.Table.WritingEntries.Last().SensorValue.Id, contract.Table.WritingEntries.Last().OutputValue.Id });
        }

        [Fact]
        public void ShiftedLayout_IsRefusedByTheContractsValidation()
        {
            // Removing "10003" and appending "x" keeps the count but moves every later argument
            // one place.
            IArgument[] shifted = Rig.BuildArguments().Where(a => a.Id != "10003").Concat(new[] { new ValueArgument("x", "x", null) }).ToArray();
            var context = new HmiContractContext(shifted, Rig.UnitEnvironment(), null);

            var error = Assert.Throws<ValidationException>(() => new HartHmiContract(context));
            Assert.Contains("RawValue_0", error.Message);
            // The provider returns null for such a list instead of passing the ValidationException
            // on.
            Assert.Null(new HmiContractProvider().GetContract(typeof(IHartHmiContract), context, Rig.ContractAssembly));
        }
    }
}
