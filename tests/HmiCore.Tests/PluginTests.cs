/*
 * Checks the UIPluginBase lifecycle with a minimal subclass. Initialize is expected to call
 * OnInitialize, setting the context's text table language to call OnLanguageChanged, and Close to
 * return what OnClosing answers. The Context gives an empty English text table, and it builds a
 * new fake environment and device each time they are read.
 */
using System.IO;
using Common.Translation;
using HMI.Core.Components;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using Xunit;

namespace HmiCore.Tests
{
    public class PluginTests
    {
        private class Context : IContext
        {
            public IArgument[] Arguments => new IArgument[0];
            public IHmiContract HmiContract { get; set; }
            public IEnvironment Environment => new FakeEnvironment();
            public IDeviceAccess DeviceAccess => new FakeDevice();
            /// <summary>
            /// The table starts with no texts, yet the test expects "Plugin.Title" to read
            /// "Conversion" after Initialize. Those texts therefore have to arrive through the base
            /// class.
            /// </summary>
            public ITextTable TextTable { get; } = new TextTable("eng", new Stream[0]);
            public HostType RunningHost => HostType.FDT1;
            public BusType CommunicationBus => BusType.HART;
            public INavigation Navigation { get; set; }
        }

        /// <summary>
        /// A plug-in as the entry points derive it from UIPluginBase.
        /// </summary>
        private class Plugin : UIPluginBase
        {
            public string Title;
            public bool MayClose;

            public override IPluginView PluginView => null;

            protected override bool OnInitialize()
            {
                // PluginContext is already set when OnInitialize runs, so the plug-in can read
                // texts here.
                this.Title = this.PluginContext.TextTable.GetText("Plugin.Title");
                return true;
            }

            /// <summary>
            /// Records the new language name so the test can see that the handler ran.
            /// </summary>
            protected override void OnLanguageChanged() => this.Title = this.PluginContext.TextTable.CurrentLanguage;

            /// <summary>
            /// MayClose starts false, so the first Close is refused.
            /// </summary>
            protected override bool OnClosing() => this.MayClose;
        }

        [Fact]
        public void UIPluginBase_InitializesWithOwnTexts_FollowsLanguage_AsksBeforeClosing()
        {
            var context = new Context();
            var plugin = new Plugin();

            Assert.True(plugin.Initialize(context));
            Assert.Equal("Conversion", plugin.Title);
            Assert.Null(plugin.GetRequiredContractType(BusType.HART));

            // Setting the language on the same table the plug-in holds is expected to update Title
            // before the next line runs.
            context.TextTable.CurrentLanguage = "deu";
            Assert.Equal("deu", plugin.Title);

            Assert.False(plugin.Close());
            plugin.MayClose = true;
            Assert.True(plugin.Close());
        }
    }
}
