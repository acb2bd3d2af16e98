/*
 * Checks the FDI host's plugin holder and environment. FdiPluginHolder is expected to load
 * TestPlugin by its class name from this assembly, start it with its contract and texts, and close
 * it on StopPlugin. The Environment, attached to a temporary appdata folder, keeps settings in
 * Settings.xml and passes traces to the Frame with mapped severity names. It refuses path access
 * before Attach and returns no settings from a file it cannot read. Each test instance gets its
 * own folder, which Dispose deletes.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Common.Translation;
using Fdi.Frame.Host;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.FDI;
using HMI.Runtime.FDI.Infrastructure;
using HMI.Runtime.FDI.Services.Communication;
using HMI.Runtime.Utils.Infrastructure;
using Xunit;
using Environment = HMI.Runtime.FDI.Services.Environment.Environment;

namespace FdiRuntime.Tests
{
    /// <summary>
    /// What the UIP builds in Init (environment, text table, context per plugin) and the holder it loads each plugin with.
    /// </summary>
    public class UipTests : IDisposable
    {
        private readonly Frame frame = new Frame();
        /// <summary>
        /// A new Guid per instance keeps each test's folder apart.
        /// </summary>
        private readonly string appDataPath = Path.Combine(Path.GetTempPath(), "FdiRuntime.Tests", Guid.NewGuid().ToString());
        private readonly Environment environment;

        public UipTests()
        {
            // The German culture is why Language is expected as "deu" and the plugin title in
            // German.
            environment = new Environment(frame, new CultureInfo("de-DE"));
            environment.Attach(this, appDataPath);
        }

        public void Dispose()
        {
            // Directory.Delete throws if the folder does not exist, and a test may never write to
            // it.
            if (Directory.Exists(appDataPath))
            {
                Directory.Delete(appDataPath, true);
            }
        }

        private IPluginIdentifier Identifier(string pluginName)
        {
            // This table has no resource streams, yet the test below expects the German title that
            // comes with the plugin's own texts.
            var textTable = new TextTable("eng", new Stream[0]) { CurrentLanguage = environment.Language };
            var context = new Context(new IArgument[0], environment, new FdiDeviceAccess(new Device(), frame), textTable, HostType.FDI, BusType.HART);
            // PluginInterfaceName names the class to load, and the contract is looked up in this
            // same assembly, so TestContract is found.
            return new PluginIdentifier { PluginAssemblyName = "FdiRuntime.Tests", PluginInterfaceName = pluginName, HmiContractAssemblyName = "FdiRuntime.Tests", Context = context };
        }

        [Fact]
        public void LoadAndStartPlugin_StartsTheNamedPluginWithContractAndTexts_AndStopPluginClosesIt()
        {
            IPluginHolder holder = FdiPluginHolder.LoadAndStartPlugin(Identifier("TestPlugin"));

            // The holder's control is the TestView, whose back-reference leads to the plugin.
            TestPlugin plugin = ((TestView)holder.PluginControl).Plugin;
            Assert.True(plugin.Started);
            Assert.IsType<TestContract>(plugin.Context.HmiContract);
            Assert.Equal("Umrechnung", plugin.Title);

            holder.StopPlugin();
            Assert.True(plugin.Closed);
        }

        [Fact]
        public void LoadAndStartPlugin_RefusesAPluginThatTheAssemblyDoesNotHold()
        {
            // An unknown class name is expected to give ArgumentException.
            Assert.Throws<ArgumentException>(() => FdiPluginHolder.LoadAndStartPlugin(Identifier("NoSuchPlugin")));
        }

        [Fact]
        public void Environment_KeepsSettingsInSettingsXml_AndTracesToTheFrame()
        {
            Assert.Equal("deu", environment.Language);
            Assert.True(environment.SaveSettings(new List<NameValuePair> { new NameValuePair("Layout", "Docked") }));
            Assert.True(File.Exists(Path.Combine(appDataPath, "Settings.xml")));
            Assert.Equal("Docked", environment.LoadSettings().Single(s => s.Name == "Layout").Value);

            environment.TraceMessage(Severity.Error, "Device busy");
            environment.TraceMessage(Severity.Debug, "Read done");
            // Error keeps its name, and Debug is traced as "Verbose".
            Assert.Equal(new[] { "Error: Device busy", "Verbose: Read done" }, frame.TraceLines);
        }

        [Fact]
        public void Environment_RefusesPathsBeforeAttach_AndReadsNoSettingsFromABrokenFile()
        {
            // This environment has no culture and is never attached.
            var detached = new Environment(frame, null);
            Assert.Throws<InvalidOperationException>(() => detached.SettingsPath);
            Assert.Throws<InvalidOperationException>(() => detached.AppDataPath);

            Directory.CreateDirectory(appDataPath);
            // The Setting element has no Value, and LoadSettings is expected to return an empty
            // list rather than throw.
            File.WriteAllText(environment.SettingsPath, "<Settings><Setting Name=\"Layout\"/></Settings>");
            Assert.Empty(environment.LoadSettings());
        }
    }
}
