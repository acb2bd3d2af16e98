using System;
using System.Collections.Generic;
using System.IO;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.Utils.Infrastructure;

namespace HMI.Core.Components
{
    /// <summary>
    /// Base of every plug-in: Initialize keeps the host's context, loads the plug-in's texts into
    /// its text table, follows the table's language changes and then calls OnInitialize.
    /// </summary>
    public abstract class UIPluginBase : IUIPlugin
    {
        public abstract IPluginView PluginView { get; }

        public string PluginId
        {
            get { return this.GetType().FullName; }
        }

        protected IContext PluginContext { get; private set; }

        /// <summary>
        /// A plug-in that needs no contract for the bus returns null.
        /// </summary>
        public virtual Type GetRequiredContractType(BusType bus)
        {
            return null;
        }

        public bool Initialize(IContext context)
        {
            this.PluginContext = context;
            this.LoadInternationalization();
            context.TextTable.LanguageChanged += this.OnLanguageChanged;
            return this.OnInitialize();
        }

        public bool InitializeInDifferentContext(IContext pluginContext, IContext otherContext)
        {
            return this.Initialize(pluginContext);
        }

        public virtual void Start()
        {
        }

        /// <summary>
        /// Returns false when the plug-in refuses to close.
        /// </summary>
        public bool Close()
        {
            return this.OnClosing();
        }

        protected abstract bool OnInitialize();

        protected virtual bool OnClosing()
        {
            return true;
        }

        protected virtual void OnLanguageChanged()
        {
        }

        protected virtual void OnContractUpdated()
        {
        }

        /// <summary>
        /// Loads the text tables of the plug-in's own assembly.
        /// </summary>
        protected virtual void LoadInternationalization()
        {
            this.PluginContext.TextTable.LoadFromResources(this.GetAssemblyStreamResources(this.GetType().Assembly.GetName().Name).ToArray());
        }

        protected List<Stream> GetAssemblyStreamResources(string assemblyName)
        {
            return AssemblyResourcesResolver.GetAssemblyStreamResources(assemblyName);
        }
    }
}
