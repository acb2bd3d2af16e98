/*
 * Runs the FDT1 plug-in loader end to end against the doubles. Each test loads TestPlugin from
 * this assembly through Fdt1PluginLoader.LoadPlugin, takes the plug-in and its context out of the
 * returned holder, and checks arguments, bus, navigation, data-model updates and device
 * communication against the in-memory Device. The constructor seeds PV_ITEM and SP_ITEM before any
 * load, and xUnit builds a new instance per test, so each test has its own device and environment.
 * Asynchronous results are awaited with events or with WaitFor, which also pumps WinForms
 * messages.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.FDT1;
using MIDETRA.DTM.PrivateFunctions;
using Xunit;

namespace Fdt1Runtime.Tests
{
    /// <summary>
    /// The FDT1 runtime as a DTM calls it: Fdt1PluginLoader.LoadPlugin with the function's arguments
    /// (assembly, view, bus, contract assembly, then the plug-in's own) and the DTM's environment.
    /// </summary>
    [Collection("WinForms")]
    public class Fdt1RuntimeTests
    {
        /// <summary>
        /// The environment is built around this device, so all communication the loader sets up
        /// reaches its value table.
        /// </summary>
        private readonly Device device = new Device();
        private readonly AppEnvironment env;

        public Fdt1RuntimeTests()
        {
            env = new AppEnvironment(device);
            device.Values["PV_ITEM"] = "1.5";
            device.Values["SP_ITEM"] = "7";
        }

        /// <summary>
        /// Puts the four fixed arguments in front, in the order the loader expects, and the
        /// plug-in's own arguments after them. Bus "1" is the value the first test expects to come
        /// out as HART.
        /// </summary>
        private IFunctionArgument[] Arguments(params IFunctionArgument[] pluginArguments)
        {
            return new IFunctionArgument[]
            {
                new FunctionArgument("Assembly", "Fdt1Runtime.Tests"),
                new FunctionArgument("View", "Fdt1Runtime.Tests.TestPlugin"),
                new FunctionArgument("Bus", "1"),
                new FunctionArgument("Contract", "Fdt1Runtime.Tests")
            }.Concat(pluginArguments).ToArray();
        }

        /// <summary>
        /// Polls up to 1000 times with 10 ms sleeps, about ten seconds at most, and pumps WinForms
        /// messages each round so UI-thread work can run. The final assert fails the test if the
        /// condition never became true.
        /// </summary>
        internal static void WaitFor(Func<bool> condition)
        {
            for (int i = 0; i < 1000 && !condition(); i++)
            {
                System.Windows.Forms.Application.DoEvents();
                Thread.Sleep(10);
            }
            Assert.True(condition());
        }

        /// <summary>
        /// Turns ReadAsync into a blocking call: the callback stores results and status and sets
        /// the event, and the wait fails the test after five seconds. Status starts as Discarded,
        /// and results stay null if the callback is given null.
        /// </summary>
        private static List<ArgumentResult> Read(IDeviceCommunication communication, IArgument argument, out RequestStatus status)
        {
            var done = new ManualResetEventSlim();
            List<ArgumentResult> results = null;
            RequestStatus result = RequestStatus.Discarded;
            communication.ReadAsync(new[] { argument }, (r, s) => { results = r?.ToList(); result = s; done.Set(); }, 0);
            Assert.True(done.Wait(5000));
            status = result;
            return results;
        }

        [Fact]
        public void LoadPlugin_RunsAWinFormsPluginInProcessWithTheDeviceAndClosesIt()
        {
            var pv = new FunctionArgument("PV", "1.5", "PV_ITEM", "1:One", "2:Two");
            IExternGUIControl holder = Fdt1PluginLoader.LoadPlugin(Arguments(pv, new FunctionArgument("SP", "7", "SP_ITEM")), env);

            // The cast to TestPlugin holds because the View argument names that type in this
            // assembly.
            var plugin = (TestPlugin)((FdtPluginHolder)holder).PluginControl;
            Assert.True(plugin.Started);
            // The plug-in's view sits inside the holder's extern control, so the plug-in runs in
            // this process.
            Assert.Contains(plugin.View, holder.ExternControl.Controls.Cast<System.Windows.Forms.Control>());
            IContext context = plugin.Context;
            // Only the plug-in's own arguments reach the context, in the order given; the
            // assembly, view, bus and contract arguments are not among them.
            Assert.Equal(new[] { "PV", "SP" }, context.Arguments.Select(a => a.Id));
            Assert.Equal("PV_ITEM", context.Arguments[0].CommunicationId);
            // The display list becomes a dictionary keyed by code whose entry pairs text with
            // code: "2:Two" gives key "2" with ("Two", "2").
            Assert.Equal(new KeyValuePair<string, string>("Two", "2"), context.Arguments[0].ValuesDictionary["2"]);
            Assert.Equal(HMI.Core.Infrastructure.Enumerations.BusType.HART, context.CommunicationBus);
            // Online because the Device double starts as CMNSTATUS_ACTIVE.
            Assert.True(context.DeviceAccess.OnlineAccess.ConnectionState.Online);

            IDeviceCommunication communication = context.DeviceAccess.OnlineAccess.DeviceCommunication;
            // The read is answered from Device.Values, so the value comes from the device's
            // PV_ITEM entry, seeded as "1.5" by the constructor, and not from the argument.
            Assert.Equal("1.5", Read(communication, context.Arguments[0], out RequestStatus status)[0].Data.Value);
            Assert.Equal(RequestStatus.Success, status);

            // The new value is set on the context's argument; WriteAsync carries it to SP_ITEM,
            // which turns the device entry from "7" into "8".
            context.Arguments[1].Value = "8";
            var written = new ManualResetEventSlim();
            RequestStatus writeStatus = RequestStatus.Discarded;
            communication.WriteAsync(new[] { context.Arguments[1] }, (r, s) => { writeStatus = s; written.Set(); });
            Assert.True(written.Wait(5000));
            Assert.Equal(RequestStatus.Success, writeStatus);
            Assert.Equal("8", device.Values["SP_ITEM"]);

            // Closing the holder runs the plug-in's closing hook, which records the close and
            // allows it.
            Assert.True(holder.Close());
            Assert.True(plugin.Closed);
        }

        [Fact]
        public void LoadPlugin_TakesAnXmlArgumentFile()
        {
            // The argument file goes into the environment's temporary data folder, which has to be
            // created first.
            string file = Path.Combine(env.AppDataPath, "arguments.xml");
            Directory.CreateDirectory(env.AppDataPath);
            File.WriteAllText(file, @"<ArrayOfXmlArgument>
  <XmlArgument><Name>Assembly</Name><DefaultValue>Fdt1Runtime.Tests</DefaultValue></XmlArgument>
  <XmlArgument><Name>View</Name><DefaultValue>Fdt1Runtime.Tests.TestPlugin</DefaultValue></XmlArgument>
  <XmlArgument><Name>Bus</Name><DefaultValue>Profibus</DefaultValue></XmlArgument>
  <XmlArgument><Name>Contract</Name><DefaultValue></DefaultValue></XmlArgument>
  <XmlArgument><Name>PV</Name><DefaultValue>2.5</DefaultValue><Unit>bar</Unit><CommItem>PV_ITEM</CommItem><ArgumentType>Numeric</ArgumentType></XmlArgument>
</ArrayOfXmlArgument>");

            // A lone File argument makes the loader take all arguments from the XML. The first
            // four entries play the fixed roles, and only PV becomes a plug-in argument.
            IExternGUIControl holder = Fdt1PluginLoader.LoadPlugin(new IFunctionArgument[] { new FunctionArgument("File", file) }, env);

            IContext context = ((TestPlugin)((FdtPluginHolder)holder).PluginControl).Context;
            // The file names the bus as Profibus, where the function arguments used the number
            // "1".
            Assert.Equal(HMI.Core.Infrastructure.Enumerations.BusType.Profibus, context.CommunicationBus);
            IArgument pv = context.Arguments.Single();
            // The value comes from DefaultValue and the communication id from CommItem.
            Assert.Equal(new[] { "PV", "2.5", "bar", "PV_ITEM" }, new[] { pv.Id, pv.Value, pv.Unit, pv.CommunicationId });
            Assert.Equal(ArgumentType.Numeric, pv.ArgumentType);
        }

        [Fact]
        public void Plugin_NavigatesToAnotherDtmFunction()
        {
            IExternGUIControl holder = Fdt1PluginLoader.LoadPlugin(Arguments(), env);
            OpenDTMFunctionNodeRequestedEventArgs request = null;
            // The handler is attached after loading. The request is checked right after Open
            // returns, so the test relies on the event being raised synchronously.
            holder.OpenDTMFunctionNodeRequestedEvent += (sender, e) => request = e;

            ((TestPlugin)((FdtPluginHolder)holder).PluginControl).Context.Navigation.Open("Diagnosis", "Node1");

            Assert.Equal(new[] { "Diagnosis", "Node1" }, new[] { request.FunctionId, request.NodeId });
        }

        [Fact]
        public void Plugin_NavigatesNowhereWhileTheDtmDoesNotListen()
        {
            // No handler is attached to the navigation event; the test passes as long as Open does
            // not throw.
            IExternGUIControl holder = Fdt1PluginLoader.LoadPlugin(Arguments(), env);

            ((TestPlugin)((FdtPluginHolder)holder).PluginControl).Context.Navigation.Open("Diagnosis", "Node1");
        }

        [Fact]
        public void Plugin_ChangesTheDtmDataModelThroughTheUpdateCycle()
        {
            var sp = new FunctionArgument("SP", "7", "SP_ITEM");
            // The array is kept so that the update handler can hand the same argument objects back
            // to the holder.
            IFunctionArgument[] arguments = Arguments(new FunctionArgument("PV", "1.5", "PV_ITEM"), sp);
            IExternGUIControl holder = Fdt1PluginLoader.LoadPlugin(arguments, env);
            // The DTM answers the update request by handing its arguments to the control.
            holder.updateDataEvent += (sender, e) => holder.UpdateDataFromExternalControl(arguments, env);
            IContext context = ((TestPlugin)((FdtPluginHolder)holder).PluginControl).Context;

            context.Arguments[1].Value = "9";
            // The offline write goes through the update cycle: the holder raises updateDataEvent,
            // the handler passes the DTM's arguments back, and "9" lands in sp while the device
            // keeps "7".
            context.DeviceAccess.OfflineAccess.WriteDataToDataModel(new[] { context.Arguments[1] });

            Assert.Equal("9", sp.Value);
            Assert.Equal("7", device.Values["SP_ITEM"]);
        }

        [Fact]
        public void LoadPlugin_ErrorPaths()
        {
            // With only the assembly argument, the loader returns null instead of a holder.
            Assert.Null(Fdt1PluginLoader.LoadPlugin(new IFunctionArgument[] { new FunctionArgument("Assembly", "Fdt1Runtime.Tests") }, env));

            // No .NET Framework 4.6.1 is registered here, so an unknown plug-in gets no helper
            // process: the holder shows the error text.
            IFunctionArgument[] arguments = Arguments();
            arguments[1] = new FunctionArgument("View", "NoSuchPlugin");
            // The loader still returns a holder, but with no plug-in inside and an error label in
            // its controls.
            var holder = (FdtPluginHolder)Fdt1PluginLoader.LoadPlugin(arguments, env);
            Assert.Null(holder.PluginControl);
            Assert.Contains(holder.Controls.Find("errorMessageLabel", true), c => c.Text == "This function requires the .NET Framework 4.6.1 or later.");

            // X is bound to an item the device does not hold, so the device raises its error
            // event; the read reports this as Failure with an invalid result.
            IContext context = ((TestPlugin)((FdtPluginHolder)Fdt1PluginLoader.LoadPlugin(Arguments(new FunctionArgument("X", "0", "UNKNOWN_ITEM")), env)).PluginControl).Context;
            List<ArgumentResult> results = Read(context.DeviceAccess.OnlineAccess.DeviceCommunication, context.Arguments[0], out RequestStatus status);
            Assert.Equal(RequestStatus.Failure, status);
            Assert.False(results[0].IsValid);
        }

        [Fact]
        public void DeviceCommunication_RunsOneTransactionAtATimeAndReportsChangedValues()
        {
            IExternGUIControl holder = Fdt1PluginLoader.LoadPlugin(Arguments(new FunctionArgument("PV", "1.5", "PV_ITEM"), new FunctionArgument("SP", "7", "SP_ITEM")), env);
            IContext context = ((TestPlugin)((FdtPluginHolder)holder).PluginControl).Context;
            IDeviceCommunication communication = context.DeviceAccess.OnlineAccess.DeviceCommunication;

            // Three reads are sent back to back, the first argument twice, and each callback
            // signals once.
            var done = new CountdownEvent(3);
            var values = new List<string>();
            foreach (IArgument argument in new[] { context.Arguments[0], context.Arguments[1], context.Arguments[0] })
            {
                communication.ReadAsync(new[] { argument }, (r, s) => { lock (values) values.Add((string)r.Single().Data.Value); done.Signal(); }, 0);
            }
            Assert.True(done.Wait(5000));
            Assert.Equal(new[] { "1.5", "7", "1.5" }, values);
            // Results come back in the order sent and the peak stays 1, so the runtime passes a
            // request to the device only after the previous one has been answered.
            Assert.Equal(1, device.MostOpenRequests);

            var changes = new List<string>();
            // Polls PV_ITEM every 20 ms. The assertion below shows that the unchanged "1.5" is
            // never reported during the first 200 ms, and that "2.5" is reported once even though
            // polling goes on for another 200 ms.
            Guid subscription = communication.CreateSubscription(new[] { context.Arguments[0] }, (r, id) => { lock (changes) changes.Add((string)r.Single().Data.Value); }, 20, true);
            Thread.Sleep(200);
            device.Values["PV_ITEM"] = "2.5";
            WaitFor(() => changes.Count == 1);
            Thread.Sleep(200);
            // Cancelled before the assertion, so no late change can be added while the list is
            // compared.
            communication.CancelSubscription(subscription);
            Assert.Equal(new[] { "2.5" }, changes);
        }

        [Fact]
        public void Subscription_KeepsPollingAfterTheCallbackThrewOnce()
        {
            IExternGUIControl holder = Fdt1PluginLoader.LoadPlugin(Arguments(new FunctionArgument("PV", "1.5", "PV_ITEM")), env);
            IContext context = ((TestPlugin)((FdtPluginHolder)holder).PluginControl).Context;
            IDeviceCommunication communication = context.DeviceAccess.OnlineAccess.DeviceCommunication;

            var changes = new List<string>();
            // The callback throws on its first value; the later "3.5" still arriving shows the
            // subscription keeps polling after the exception.
            Guid subscription = communication.CreateSubscription(new[] { context.Arguments[0] }, (r, id) =>
            {
                lock (changes)
                {
                    changes.Add((string)r.Single().Data.Value);
                    if (changes.Count == 1)
                    {
                        throw new InvalidOperationException("The plug-in failed.");
                    }
                }
            }, 20, true);
            device.Values["PV_ITEM"] = "2.5";
            WaitFor(() => changes.Count == 1);
            device.Values["PV_ITEM"] = "3.5";
            WaitFor(() => changes.Count == 2);
            communication.CancelSubscription(subscription);
            Assert.Equal(new[] { "2.5", "3.5" }, changes);
        }
    }
}
