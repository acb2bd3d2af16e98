using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Fdi.DataTypes;
using Fdi.DeviceAccess;
using Fdi.Frame.Host;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.FDI.Infrastructure;
using HMI.Runtime.FDI.Services.Communication;
using HMI.Runtime.FDI.Services.Communication.Online;
using Xunit;

namespace FdiRuntime.Tests
{
    /// <summary>
    /// The device communication that the UIP hands its plugins, against the device model stand-in. The frame's
    /// progress bar needs a running WPF dispatcher, so the transactions show their progress on a flag here.
    /// </summary>
    public class DeviceCommunicationTests
    {
        private class Progress : ICommunicationProgress
        {
            public bool IsActive { get; set; }
        }

        private const int Timeout = 5000;
        private const int FloatType = 4;

        private readonly Device device = new Device();
        private readonly Progress progress = new Progress();
        private readonly IDeviceCommunication communication;

        public DeviceCommunicationTests()
        {
            communication = new FdiDeviceCommunication(new FdiDeviceTransactionsHandler(device, progress));
            AddParameter("PV", FloatType, 1.5f);
            device.SetAttribute("/ParameterSet/PV", AttributeType.ATT_LABEL, "Primary value");
            device.SetAttribute("/ParameterSet/PV", AttributeType.Unit, new EUInfo(new LocalizedText("bar", "en-US")));
        }

        private void AddParameter(string name, int dataType, object value)
        {
            device.SetAttribute("/ParameterSet/" + name, AttributeType.ATT_NAME, name);
            device.SetAttribute("/ParameterSet/" + name, AttributeType.ATT_DATA_TYPE, dataType);
            device.SetAttribute("/ParameterSet/" + name, AttributeType.Value, value);
        }

        private static IArgument Argument(string communicationId, string value = "")
        {
            return new Argument(CultureInfo.InvariantCulture, communicationId, value);
        }

        private static List<ArgumentResult> Completed(Action<Action<IEnumerable<ArgumentResult>, RequestStatus>> request, RequestStatus expected = RequestStatus.Success)
        {
            var done = new TaskCompletionSource<List<ArgumentResult>>();
            request((results, status) => done.SetResult(status == expected ? results.ToList() : null));
            Assert.True(done.Task.Wait(Timeout));
            Assert.NotNull(done.Task.Result);
            return done.Task.Result;
        }

        private List<ArgumentResult> Read(params IArgument[] arguments)
        {
            return Completed(callback => communication.ReadAsync(arguments, new ReadRequestCompleted(callback), 0));
        }

        private List<ArgumentResult> Write(params IArgument[] arguments)
        {
            return Completed(callback => communication.WriteAsync(arguments, new WriteRequestCompleted(callback)));
        }

        [Fact]
        public void ReadAsync_GivesValueLabelAndUnit_AndAnUnknownNodeAsInvalid()
        {
            List<ArgumentResult> results = Read(Argument("PV"), Argument("XX"));

            Assert.True(results[0].IsValid);
            Assert.Equal(1.5f, results[0].Data.Value);
            Assert.Equal("Primary value", results[0].Label);
            Assert.Equal("bar", ((EUInfo)results[0].Data.Unit).DisplayName.Text);
            Assert.False(results[1].IsValid);
            Assert.NotNull(results[1].ErrorMessage);
        }

        [Fact]
        public void WriteAsync_LocksWritesAndUnlocks_AndReportsANodeThatCannotBeLockedAsFailed()
        {
            Assert.True(Write(Argument("PV", "2.5")).Single().IsValid);
            Assert.Equal(2.5f, device.GetAttribute("/ParameterSet/PV", AttributeType.Value));

            // The write unlocked the node, so another client can lock it now; the next write then fails.
            var node = new NodeSpecifier("/ParameterSet/PV", true);
            device.AccessControl.EndInitLock(device.AccessControl.BeginInitLock(node, null, null, null));

            ArgumentResult refused = Write(Argument("PV", "3.5")).Single();
            Assert.False(refused.IsValid);
            Assert.Equal(2.5f, device.GetAttribute("/ParameterSet/PV", AttributeType.Value));
        }

        [Fact]
        public void Transactions_RunOneAfterTheOtherInTheOrderGiven()
        {
            var read = new TaskCompletionSource<object>();
            communication.WriteAsync(new[] { Argument("PV", "4.5") }, null);
            communication.ReadAsync(new[] { Argument("PV") }, (results, status) => read.SetResult(results.Single().Data.Value), 0);

            Assert.True(read.Task.Wait(Timeout));
            Assert.Equal(4.5f, read.Task.Result);
        }

        [Fact]
        public void HexStringArrays_AreReadAndWrittenNibbleWiseWithEachPairSwapped()
        {
            device.SetAttribute("/ParameterSet/CODE", AttributeType.ATT_NAME, "CODE");
            for (int i = 0; i < 3; i++)
            {
                device.SetAttribute("/ParameterSet/CODE/" + i, AttributeType.Value, (ulong)(i + 1));
            }

            var code = new Argument(CultureInfo.InvariantCulture, "CODE", "", CommunicationFormat.Nibble, ValueFormat.HexString, 3);
            Assert.Equal("213", Read(code).Single().Data.Value);

            code.Value = "A5B";
            Assert.True(Write(code).Single().IsValid);
            Assert.Equal(new object[] { 5UL, 10UL, 11UL }, Enumerable.Range(0, 3).Select(i => device.GetAttribute("/ParameterSet/CODE/" + i, AttributeType.Value)));
        }

        [Fact]
        public void BrowseAsync_GivesTheFiveRootMenus_WithTheirMenusOrTheWholeTree()
        {
            device.SetAttribute("/device_root_menu/setup", AttributeType.ATT_LABEL, "Setup");
            device.SetAttribute("/device_root_menu/setup/basic", AttributeType.ATT_LABEL, "Basic");
            device.SetAttribute("/diagnostic_root_menu/status", AttributeType.ATT_LABEL, "Status");

            foreach (bool browseAll in new[] { false, true })
            {
                var done = new TaskCompletionSource<IList<IFdiDataModelNode>>();
                ((FdiDeviceCommunication)communication).BrowseAsync((nodes, complete) => done.SetResult(nodes), browseAll);
                Assert.True(done.Task.Wait(Timeout));

                IList<IFdiDataModelNode> roots = done.Task.Result;
                Assert.Equal(new[] { "/device_root_menu", "/diagnostic_root_menu", "/maintenance_root_menu", "/process_variables_root_menu", "/offline_root_menu" }, roots.Select(n => n.NodePath));
                IFdiDataModelNode setup = roots[0].SubNodes.Single();
                Assert.Equal("Setup", setup.Label);
                Assert.Same(roots[0], setup.Parent);
                Assert.Equal(browseAll ? new[] { "Basic" } : new string[0], setup.SubNodes.Select(n => n.Label));
                Assert.Equal("Status", roots[1].SubNodes.Single().Label);
            }
        }

        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void CreateSubscription_DeliversTheValueAndItsChanges_UntilCancelled(bool notifyOnDataChange)
        {
            var updates = new BlockingCollection<Tuple<object, Guid>>();
            Guid id = communication.CreateSubscription(new[] { Argument("PV") }, (results, subscriptionId) => updates.Add(Tuple.Create(results.Single().Data.Value, subscriptionId)), 50, notifyOnDataChange);

            Assert.Equal(id, WaitFor(updates, 1.5f));
            device.SetAttribute("/ParameterSet/PV", AttributeType.Value, 7f);
            WaitFor(updates, 7f);

            communication.CancelSubscription(id);
            Thread.Sleep(200);
            while (updates.TryTake(out _))
            {
            }
            device.SetAttribute("/ParameterSet/PV", AttributeType.Value, 9f);
            Assert.False(updates.TryTake(out _, 300));
        }

        private static Guid WaitFor(BlockingCollection<Tuple<object, Guid>> updates, object value)
        {
            Tuple<object, Guid> update;
            do
            {
                Assert.True(updates.TryTake(out update, Timeout));
            }
            while (!value.Equals(update.Item1));
            return update.Item2;
        }

        [Fact]
        public void StagingCalls_AreNotSupported()
        {
            Assert.Throws<NotSupportedException>(() => communication.StageWrite(new[] { Argument("PV", "1") }, null, "plugin", new StagingOptions()));
            Assert.Throws<NotSupportedException>(() => communication.CommitStagedTransactions("plugin"));
            Assert.Throws<NotSupportedException>(() => communication.GetStagedTransactionsCount("plugin"));
            Assert.Throws<NotSupportedException>(() => communication.GetPendingTransactionsCount("plugin"));
            Assert.Throws<NotSupportedException>(() => communication.DiscardTransactions("plugin"));
        }
    }
}
