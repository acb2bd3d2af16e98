/*
 * Runs the conversion plug-in's device jobs (read, write and delete the table, read and write its
 * units, read the live sensor value) through the business of a Rig, whose device double keeps
 * argument values by id such as "373" or "386". Results are taken from the completion callbacks
 * right after each call returns, so the tests depend on the double answering before the call
 * returns; its Hold flag delays the answer until Release. Entries and Pairs translate between flat
 * number lists and table entries, and the validator and view models used by the wizard pages check
 * the same data the device sees.
 */
using System.Collections.Generic;
using System.Linq;
using ConversionChartTable.UI.WPF.ViewModels;
using ConversionChartTable.UI.WPF.ViewModels.Interfaces;
using ConversionChartTable.ViewModel.Common.Interfaces;
using ConversionPlugin.Business;
using ConversionPlugin.UI.WPF.CustomControls.ConversionChartTableOperations.ViewModel;
using ConversionPlugin.UI.WPF.ViewsModels;
using ConversionPlugin.UI.WPF.ViewsModels.Steps;
using HMI.Controls.WPF.Containers.NotificationContainer;
using HMI.Core.Infrastructure.DeviceAccess;
using Xunit;

namespace ConversionPlugin.Tests
{
    /// <summary>
    /// The plug-in's device jobs, each as the wizard's pages run it: through the business that
    /// BusinessFactory creates from the runtime's context, against the device double.
    /// </summary>
    public class BusinessTests
    {
        /// <summary>
        /// Takes alternating sensor and output values, so (0, 0, 4.5, 30) gives the entries 0→0 and
        /// 4.5→30; the length must be even because pairs[i + 1] is read.
        /// </summary>
        private static TableEntries Entries(params double[] pairs)
        {
            var entries = new TableEntries();
            for (int i = 0; i < pairs.Length; i += 2)
            {
                entries.Add(new TableEntry { SensorValue = pairs[i], OutputValue = pairs[i + 1] });
            }
            return entries;
        }

        /// <summary>
        /// Inverse of Entries, flattening each entry into its sensor and output value.
        /// </summary>
        private static double[] Pairs(ITable table) => table.Entries.SelectMany(e => new[] { e.SensorValue, e.OutputValue }).ToArray();

        /// <summary>
        /// Returns the table only if the callback ran before ReadTableAsync returned; a failed read
        /// or a callback that comes later leaves null.
        /// </summary>
        private static ITable ReadTable(Rig rig)
        {
            ITable read = null;
            rig.Business.Device.ReadTableAsync((ok, table) => read = ok ? table : null);
            return read;
        }

        [Fact]
        public void ReadTable_FromDevice_GivesEntriesUnitsAndFlags()
        {
            var rig = new Rig();
            rig.DeviceHoldsTable("EMF_mV_0", "Volume_L_1", 0, 0, 10, 50, 20, 100);
            // "374" is the IsValid argument (see ContractTests), so "0" makes the table read as
            // not valid while it still reads as active.
            rig.Device.Values["374"] = "0";

            ITable table = ReadTable(rig);

            Assert.Equal(new double[] { 0, 0, 10, 50, 20, 100 }, Pairs(table));
            Assert.Equal("EMF_mV_0", table.Units.SensorValue);
            Assert.Equal("Volume_L_1", table.Units.OutputValue);
            Assert.False(table.IsValid);
            Assert.True(table.IsActive);
            // Matches contract.Table.MaxEntryCount asserted in ContractTests.
            Assert.Equal(50, table.MaxEntryCount);
            Assert.False(rig.Business.Device.IsBusy());
        }

        [Fact]
        public void WriteValidTable_ValidatesWritesReadsBackAndReportsCompletion()
        {
            var rig = new Rig();
            var rows = new List<IConversionItem> { new ConversionChartTableItem(0, 0), new ConversionChartTableItem(4.5, 30) };
            Assert.True(new TableValidator().ValidateTable(rows, out _, out _, out _));

            bool written = false;
            var units = new TableUnits { SensorValue = "Length_m_0", OutputValue = "Volume_m³_0" };
            rig.Business.Device.WriteTableAsync(units, Entries(0, 0, 4.5, 30), true, ok => written = ok);
            ITable readBack = ReadTable(rig);
            var notification = new NotificationViewModel(rig.TextTable);
            notification.Show(NotificationType.DeviceWriteCompleted);

            Assert.True(written);
            Assert.Equal(new[] { 0, 0, 4.5, 30 }, Pairs(readBack));
            Assert.Equal("Volume_m³_0", readBack.Units.OutputValue);
            // "373" takes the entry count 2 and "668", the IsActive argument, takes "1"; "386"
            // holds the sensor unit.
            Assert.Equal(new[] { "2", "2", "1", "Length_m_0", "Volume_m³_0" },
                new[] { "373", "508", "668", "386", "392" }.Select(id => rig.Device.Values[id]));
            Assert.Equal("The table was written to the device.", notification.Title);
            Assert.Equal(eViewType.Timeout, notification.ViewType);
        }

        [Fact]
        public void InvalidTable_IsRefusedWithItsErrorText()
        {
            var rig = new Rig();
            // Sensor values must rise from row to row; 5 after 10 breaks that, and the error names
            // the 1-based row 3.
            var rows = new List<IConversionItem> { new ConversionChartTableItem(0, 0), new ConversionChartTableItem(10, 20), new ConversionChartTableItem(5, 30) };

            bool valid = new TableValidator().ValidateTable(rows, out eTableValidatorError error, out int row, out IConversionItem wrongItem);
            string shown = new TableErrorTextProvider(rig.TextTable).TableErrorToStringError(error, row, wrongItem);

            Assert.False(valid);
            Assert.Equal("Row 3: the sensor value 5 must be above the one before.", shown);
        }

        [Fact]
        public void DeleteTable_WritesAnEmptyTableThatReadsBackEmpty()
        {
            var rig = new Rig();
            rig.DeviceHoldsTable("EMF_mV_0", "Volume_L_1", 0, 0, 10, 50);

            bool deleted = false;
            // Deleting sets the entry count "373" and the IsActive argument "668" to "0", and a
            // count of 0 reads back as no entries.
            rig.Business.Device.DeleteTableAsync(new TableUnits { SensorValue = "EMF_mV_0", OutputValue = "Volume_L_1" }, false, ok => deleted = ok);

            Assert.True(deleted);
            Assert.Equal("0", rig.Device.Values["373"]);
            Assert.Equal("0", rig.Device.Values["668"]);
            Assert.Empty(ReadTable(rig).Entries);
        }

        [Fact]
        public void TableUnits_ReadIntoTheSelectors_AndWritten()
        {
            var rig = new Rig();
            rig.DeviceHoldsTable("Resistance_kOhm_1", "Mass_kg_1");
            var contract = (ConversionPlugin.Contract.IBaseHmiContract)rig.HmiContract;
            var sensorUnits = new MeasurementUnitClassesViewModel(contract.SensorUnits, rig.TextTable);
            var outputUnits = new MeasurementUnitClassesViewModel(contract.OutputUnits, rig.TextTable);

            ITableUnits read = null;
            // Select returns whether the code was found; the code "Resistance_kOhm_1" selects the
            // class Resistance, and a unit's name is its code behind "$COMBOBOX_UnitCodes_".
            rig.Business.Device.ReadTableUnitsAsync((ok, units) => read = units, false);
            Assert.True(sensorUnits.Select(read.SensorValue));
            Assert.True(outputUnits.Select(read.OutputValue));
            Assert.Equal("Resistance", sensorUnits.SelectedUnitClass.Name);
            Assert.Equal("$COMBOBOX_UnitCodes_Mass_kg_1", outputUnits.SelectedUnitClass.SelectedUnit.Name);

            bool written = false;
            rig.Business.Device.WriteTableUnitsAsync(new TableUnits { SensorValue = "EMF_V_1", OutputValue = "Mass_lb_2" }, ok => written = ok);
            Assert.True(written);
            // The units go to "386" (sensor) and "387" (output), the ids of
            // contract.Table.SensorUnit and OutputUnit.
            Assert.Equal(new[] { "EMF_V_1", "Mass_lb_2" }, new[] { rig.Device.Values["386"], rig.Device.Values["387"] });
        }

        [Fact]
        public void AdditionalPoint_FromTheLiveSensorValue_IsWrittenAsAOnePointTable()
        {
            var rig = new Rig();
            // "534" is the CurrentSensorValue argument and "535" supplies the unit that
            // ReadSensorAsync hands back with it.
            rig.Device.Values["534"] = "12.5";
            rig.Device.Values["535"] = "EMF_mV_0";
            var sensorUnits = new MeasurementUnitClassesViewModel(((ConversionPlugin.Contract.IBaseHmiContract)rig.HmiContract).SensorUnits, rig.TextTable);

            string value = null, unit = null;
            rig.Business.Device.ReadSensorAsync((ok, v, u) => { value = v; unit = u; });
            Assert.True(sensorUnits.Find(unit, out IMeasurementUnitClassViewModel unitClass, out _));
            Assert.Equal("EMF", unitClass.Name);

            var rows = new List<IConversionItem> { new ConversionChartTableItem(UnitHandling.UnitConversion.StringToDouble(value), 40) };
            // A single row fails the plain validator but passes once AsAddAdditionalPoint is set,
            // which is how the additional point gets accepted.
            Assert.False(new TableValidator().ValidateTable(rows, out _, out _, out _));
            Assert.True(new TableValidator { AsAddAdditionalPoint = true }.ValidateTable(rows, out _, out _, out _));
            rig.Business.Device.WriteTableAsync(new TableUnits { SensorValue = unit, OutputValue = "Volume_L_1" }, Entries(12.5, 40), true, ok => { });
            Assert.Equal(new[] { 12.5, 40 }, Pairs(ReadTable(rig)));
        }

        [Fact]
        public void WhileTheDeviceAnswers_TheDeviceIsBusy_SoClosingIsRefused()
        {
            var rig = new Rig();
            var busy = new List<bool>();
            rig.Business.Device.BusyChanged += b => busy.Add(b);
            // Hold keeps the double from answering until Release, so the job stays open and IsBusy
            // is true.
            rig.Device.Hold = true;

            rig.Business.Device.ReadTableAsync((ok, table) => { });
            Assert.True(rig.Business.Device.IsBusy());
            rig.Device.Release();

            Assert.False(rig.Business.Device.IsBusy());
            // BusyChanged fires once when the job starts and once when it ends.
            Assert.Equal(new[] { true, false }, busy);
        }

        [Fact]
        public void DeviceErrors_EndTheJobAsFailure_WithNothingHalfRead()
        {
            var rig = new Rig();
            rig.DeviceHoldsTable("EMF_mV_0", "Volume_L_1", 0, 0, 10, 50);
            rig.Device.Answer = RequestStatus.Failure;

            bool? read = null, written = null;
            // read ends false only if the callback reports failure and hands over no table.
            rig.Business.Device.ReadTableAsync((ok, table) => read = ok || table != null);
            rig.Business.Device.WriteTableAsync(new TableUnits(), Entries(1, 1, 2, 2), true, ok => written = ok);

            Assert.False(read);
            Assert.False(written);
            // The count from DeviceHoldsTable, two pairs, is still "2", so the failed write left
            // the stored count as it was.
            Assert.Equal("2", rig.Device.Values["373"]);
            Assert.False(rig.Business.Device.IsBusy());
        }

        [Fact]
        public void EntryCountAboveTheTableSize_ReadsAsAnEmptyTable()
        {
            var rig = new Rig();
            rig.DeviceHoldsTable("EMF_mV_0", "Volume_L_1", 0, 0);
            // 51 is one above MaxEntryCount 50, and such a count reads as an empty table rather
            // than as 51 entries.
            rig.Device.Values["373"] = "51";

            Assert.Empty(ReadTable(rig).Entries);
        }
    }
}
