/*
 * Runs the NE107 status and mapping jobs against Device, whose FakeDevice holds the raw status and
 * mapping words. StatusConfig gets the bus's contract from the context, fills a StatusInfo from
 * the contract config and the information sets, creates and initializes the config, and stops its
 * clock. Tests then set device values, call Run or the mapping transmission themselves, and check
 * the categories, groups and events that StatusInfo reports, the state machine status, and the
 * order of mapping states. FakeDevice answers synchronously here, so each call has finished before
 * the asserts.
 */
using System.Collections.Generic;
using System.Linq;
using Common.Translation;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Runtime.Utils.Infrastructure;
using NE107.Business.Bus;
using NE107.Business.Configuration;
using NE107.Business.Mapping;
using NE107.Business.Payload;
using NE107.Business.Payload.Components;
using NE107.Contract;
using NE107StatusPlugin.UI.WPF.ViewModels.Mapping;
using Xunit;

namespace NE107.Tests
{
    /// <summary>
    /// The plug-ins' jobs, set up as their entry points do; the WPF view models (which need a WPF
    /// application) are stood in for by a listener attached to the state machine.
    /// </summary>
    public class NE107Tests
    {
        private static NE107Config StatusConfig(Device device, bool withMeasurement, out StatusInfo info)
        {
            // HART uses the HART contract and every other bus uses the FF contract.
            INE107Contract contract = device.CommunicationBus == BusType.HART ? (INE107Contract)device.Contract<IHARTNE107Contract>() : device.Contract<IFFNE107Contract>();
            info = new StatusInfo(device.CommunicationBus, withMeasurement, contract.IsCompressionEnabled);
            // info must be filled before config.Initialize receives it. The clock is stopped
            // afterwards so that the test's own Run calls drive the state machine.
            PayloadInitializer.Initialize(info, contract.Config, device.Environment);
            NE107Config config = ConfigFactory.CreateStatusConfig(device.CommunicationBus);
            config.Initialize("NE107", device, info);
            config.Clock.Stop();
            return config;
        }

        private static string[] Labels(IEnumerable<Category> categories) => categories.Select(c => c.Label).ToArray();

        [Fact]
        public void InfoPanel_ShowsRaisedCategoryAndMeasurement_RereadsOnClick_StoresSelection_ShowsOffline()
        {
            var device = Device.FFDevice();
            NE107Config config = StatusConfig(device, true, out StatusInfo info);
            var view = new Listener();
            config.StateMachine.Attach(view);
            var args = (NE107Args)config.Arguments;
            // With mask bit = group id, 8 = 1 << 3 raises group 3 (Sensor) in Failure. PV_UNIT 32
            // maps to $DEGC through UNITS_T.
            device.Access.Values["FAIL_ACTIVE"] = "8";
            device.Access.Values["PV"] = "21.5";
            device.Access.Values["SV"] = "3.2";

            config.StateMachine.Run();

            // Parses the payload the listener received in NotifySuccess.
            StatusInfo status = StatusInfo.TryParse(view.Payload);
            Category category = status.GetRaisedCategories().First();
            Assert.Equal(("Failure", "Failure.png", "Sensor"), (category.Label, category.IconName, status.GetRaisedGroups().First().Label));
            Assert.True(status.MeasurementValueMeaningful());
            // SelectedMeasurementIndex starts at 0, which is PV.
            MeasurementArgs shown = args.AvailableMeasurements[args.SelectedMeasurementIndex.GetValueAsInt()];
            Assert.Equal(("PV", "21.5", "$DEGC"), (shown.ValueMeasurement.Label, shown.ValueMeasurement.Value, shown.AvailableUnits.First(u => shown.UnitValue.Value.Equals(u.Value)).Name));
            Assert.Equal(StateMachineStatus.Success, config.StateMachine.Status);

            device.Access.Values["FAIL_ACTIVE"] = "0";
            // 32 = 1 << 5 raises group 5 (Electronics) in Maintenance.
            device.Access.Values["MAINT_ACTIVE"] = "32";
            config.StateMachine.Run();
            Assert.Equal(("Maintenance", "Electronics"), (info.GetRaisedCategories().First().Label, info.GetRaisedGroups().First().Label));
            // SV is still "0" because only the selected measurement is read.
            Assert.Equal("0", args.AvailableMeasurements[1].ValueMeasurement.Value);

            // Selecting index 1 makes the next Run read SV.
            args.SelectedMeasurementIndex.SetValueFromInt(1);
            config.StateMachine.Run();
            Assert.Equal("3.2", args.AvailableMeasurements[1].ValueMeasurement.Value);

            device.Access.Online = false;
            device.Access.Answer = RequestStatus.Failure;
            config.StateMachine.Run();
            // Going offline gives the Offline status and exactly one NotifyFailure on the
            // listener.
            Assert.Equal((StateMachineStatus.Offline, 1), (config.StateMachine.Status, view.Failures));
        }

        [Fact]
        public void DetailedStatus_BuildsCategoriesGroupsEventsFromDeviceStatus_RereadsAfterReconnect()
        {
            var device = Device.FFDevice();
            NE107Config config = StatusConfig(device, false, out StatusInfo info);
            device.Access.Values["FAIL_ACTIVE"] = "8";
            device.Access.Values["MAINT_ACTIVE"] = "32";
            // With compression on (argument 3 is "1"), the test expects EXT_ACTIVE "2" to raise
            // only Sensor drift among group 3's events.
            device.Access.Values["EXT_ACTIVE"] = "2";

            config.StateMachine.Run();

            Assert.Equal(new[] { "Failure", "Maintenance" }, Labels(info.GetRaisedCategories()));
            // GetRaisedGroups takes a category id (4 is Failure), and GetRaisedEvents takes a
            // group id.
            Assert.Equal(new[] { "Sensor" }, info.GetRaisedGroups(4).Select(g => g.Label));
            Assert.Equal(new[] { "Sensor drift" }, info.GetRaisedEvents(3).Select(e => e.Label));
            Assert.Equal(new[] { "Memory" }, info.GetRaisedEvents(5).Select(e => e.Label));
            // No measurement was requested, so no measurement value is meaningful.
            Assert.False(info.MeasurementValueMeaningful());

            device.Access.Online = false;
            device.Access.Answer = RequestStatus.Failure;
            config.StateMachine.Run();
            Assert.Equal(StateMachineStatus.Offline, config.StateMachine.Status);

            // After reconnecting, the next Run reads again, and with FAIL_ACTIVE cleared only
            // Maintenance remains.
            device.Access.Online = true;
            device.Access.Answer = RequestStatus.Success;
            device.Access.Values["FAIL_ACTIVE"] = "0";
            config.StateMachine.Run();
            Assert.Equal(new[] { "Maintenance" }, Labels(info.GetRaisedCategories()));
        }

        [Fact]
        public void Mapping_ReadsEditsWritesSetsDefault_WriteFailsOffline()
        {
            var device = Device.FFDevice();
            var contract = device.Contract<IFFNE107MappingContract>();
            var info = new StatusInfo(device.CommunicationBus, false, contract.IsCompressionEnabled);
            PayloadInitializer.Initialize(info, contract.Config, device.Environment);
            MappingConfig config = ConfigFactory.CreateMappingConfig(device.CommunicationBus);
            config.Initialize("NE107", device, info);
            var states = new List<MappingState>();
            // Records every mapping state in the order it is raised.
            config.MappingUpdated += (sender, e) => states.Add(e.State);
            device.Access.Values["FAIL_MAP"] = "8";
            // FAIL_MAP 8 maps Sensor (bit 3) to Failure. MAINT_MAP 40 = 8 | 32 maps Sensor and
            // Electronics to Maintenance. EXT_MAP 1 enables only Sensor's first event.
            device.Access.Values["MAINT_MAP"] = "40";
            device.Access.Values["EXT_MAP"] = "1";

            config.MappingTransmission.ReadFromDevice();
            // Copies the mapping that was just read into info so the view models see it.
            config.MappingTransmission.WriteMappingToPayload(info);

            Assert.Equal(new[] { MappingState.Reading, MappingState.Read }, states.ToArray());
            EventGroup sensor = info.EventGroups.First(g => g.Id == 3);
            var categories = info.GetCategories().Select(c => new CategoryMappingViewModel(c, null, config.IsMultiCategorySelection)).ToList();
            var row = new EventGroupMappingViewModel(sensor, categories, config.IsMultiCategorySelection, config.IsCompressionEnabled);
            Assert.Equal(new[] { "Maintenance", "Failure" }, row.GroupCategories.Where(c => c.IsPresent).Select(c => c.Label));
            Assert.Equal(new[] { true, false }, row.SingleEvents.Select(e => e.IsEnabled));

            CategoryMappingViewModel failure = row.GroupCategories.First(c => c.Label == "Failure");
            failure.IsPresent = true;
            // The test expects Failure to read back false after being set, and that false is what
            // UpdateCategoryMask receives.
            Assert.False(failure.IsPresent);
            row.UpdateCategoryMask(failure.Category, failure.IsPresent);
            row.SingleEvents[1].IsEnabled = true;
            config.MappingTransmission.WriteMappingToArguments(info);
            // The expected result is FAIL_MAP 0, since Sensor left Failure, MAINT_MAP unchanged at
            // 40, and EXT_MAP 3 = 1 | 2, since both events are now enabled.
            config.MappingTransmission.WriteToDevice();

            Assert.Equal(new[] { MappingState.Changed, MappingState.Writing, MappingState.Written }, states.Skip(2).ToArray());
            Assert.Equal(("0", "40", "3"), (device.Access.Values["FAIL_MAP"], device.Access.Values["MAINT_MAP"], device.Access.Values["EXT_MAP"]));

            // Changes the default of the fourth mapping argument before the reset.
            contract.Config.MappingArguments[3].DefaultValue = "8";
            config.MappingTransmission.SetToDefault();
            config.MappingTransmission.WriteMappingToPayload(info);
            Assert.Equal(MappingState.Default, states.Last());
            // After the reset, Sensor's mask is expected to be 16, the Failure bit (1 << 4), and
            // Electronics' mask 1.
            Assert.Equal((16UL, 1UL), (sensor.CategoryMask, info.EventGroups.First(g => g.Id == 5).CategoryMask));

            device.Access.Online = false;
            device.Access.Answer = RequestStatus.Failure;
            // The failed write raises Writing and then Error, and FakeDevice stores nothing, so
            // FAIL_MAP stays "0".
            config.MappingTransmission.WriteToDevice();
            Assert.Equal(new[] { MappingState.Writing, MappingState.Error }, states.Skip(states.Count - 2).ToArray());
            Assert.Equal("0", device.Access.Values["FAIL_MAP"]);
        }

        /// <summary>
        /// FF: a group is raised in the categories whose active word has its bit, whatever its own
        /// mask; without compression all its events are raised. HART: bit n of the status bytes
        /// (byte n / 8, bit n % 8) raises group n in every category of its mask.
        /// </summary>
        [Fact]
        public void StatusDecoding_FFByActiveWords_HARTByStatusBytesAndGroupMask()
        {
            var ff = Device.FFDevice();
            // Turns compression off.
            ff.Arguments[3].Value = "0";
            NE107Config config = StatusConfig(ff, false, out StatusInfo info);
            // 40 = 8 | 32 raises groups 3 and 5 in Failure, even though the mask of Electronics
            // holds only Maintenance.
            ff.Access.Values["FAIL_ACTIVE"] = "40";
            config.StateMachine.Run();
            Assert.Equal(new[] { "Sensor", "Electronics" }, info.GetRaisedGroups(4).Select(g => g.Label));
            Assert.Empty(info.GetRaisedGroups(1));
            Assert.Equal(2, info.GetRaisedEvents(3).Count());

            var hart = new Device(BusType.HART, 2, "STATUS0", "STATUS1");
            config = StatusConfig(hart, false, out info);
            // Sensor's mask becomes Failure | Check, and the second group's id becomes 13.
            info.EventGroups[0].CategoryMask = 16 | 8;
            info.EventGroups[1].Id = 13;
            // STATUS0 8 is bit 3 of byte 0, so n = 3 raises Sensor in Failure and Check. STATUS1
            // 32 is bit 5 of byte 1, so n = 8 + 5 = 13 raises Electronics in Maintenance.
            hart.Access.Values["STATUS0"] = "8";
            hart.Access.Values["STATUS1"] = "32";
            config.StateMachine.Run();
            Assert.Equal(new[] { "Failure", "Check", "Maintenance" }, Labels(info.GetRaisedCategories()));
            Assert.Equal(new[] { "Sensor", "Electronics" }, info.GetRaisedGroups().Select(g => g.Label));
        }

        /// <summary>
        /// The mapping's notification takes the captions of its buttons from the plug-in's texts.
        /// </summary>
        [Fact]
        public void MappingNotification_FindsItsButtonCaptionsInThePluginTexts()
        {
            // Loads the resource streams of the assembly named NE107StatusHandlingPlugin; both
            // button ids must resolve to English captions.
            var texts = new TextTable("eng", AssemblyResourcesResolver.GetAssemblyStreamResources("NE107StatusHandlingPlugin"));
            Assert.Equal(("Yes", "No"), (texts.GetText("HMI.Controls.WPF.Notification.YesButtonText"), texts.GetText("HMI.Controls.WPF.Notification.NoButtonText")));
        }
    }
}
