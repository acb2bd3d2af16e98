/*
 * Provides a minimal plugin and HART contract that UipTests load by name from this assembly. The
 * plugin sets a flag or field at each step the holder drives: Title is read from its texts in
 * OnInitialize, Started is set in Start, and Closed is set in OnClosing. This lets a test see
 * which steps ran. Its view points back to the plugin, so a test that holds only the holder's
 * control can still reach the plugin.
 */
using System;
using HMI.Core.Components;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;

namespace FdiRuntime.Tests
{
    /// <summary>
    /// A plugin as the UIP loads it by name from this assembly, with its contract and its texts (Texts.xml).
    /// </summary>
    public class TestPlugin : UIPluginBase
    {
        private readonly TestView view;

        public TestPlugin()
        {
            // The view is created with the plugin and keeps a reference back to it.
            view = new TestView { Plugin = this };
        }

        public string Title { get; private set; }

        public bool Started { get; private set; }

        public bool Closed { get; private set; }

        public IContext Context => PluginContext;

        public override IPluginView PluginView => view;

        public override Type GetRequiredContractType(BusType bus)
        {
            // Only the HART bus asks for a contract type; every other bus gets null.
            return bus == BusType.HART ? typeof(ITestContract) : null;
        }

        protected override bool OnInitialize()
        {
            // UipTests runs with German settings and expects "Umrechnung" here.
            Title = PluginContext.TextTable.GetText("Plugin.Title");
            return true;
        }

        public override void Start()
        {
            Started = true;
        }

        protected override bool OnClosing()
        {
            Closed = true;
            return true;
        }
    }

    public class TestView : IPluginView
    {
        public bool IsEnabled { get; set; }

        public TestPlugin Plugin { get; set; }
    }

    public interface ITestContract : IHmiContract
    {
    }

    public class TestContract : ITestContract
    {
        public TestContract(IHmiContractContext context)
        {
        }

        public BusType BusType => BusType.HART;

        public IHmiContractResourceResolver ResourceResolver => null;
    }
}
