using HMI.Core.Components;
using HMI.Core.Infrastructure.Interfaces;
using Simulation.UI.WinForms.Views;

namespace Simulation.UI.WinForms
{
   /// <summary>
   /// The entry point of the windows forms plugin.
   /// </summary>
   public class EntryPoint : UIPluginBase
   {
      /// <summary>
      /// The view is created with the plugin, so PluginView returns the same instance before and
      /// after the host calls OnInitialize.
      /// </summary>
      private Profibus pbView = new Profibus();

      /// <summary>
      /// View of the plugin.
      /// </summary>
      public override IPluginView PluginView
      {
         get
         {
            return pbView;
         }
      }

      /// <summary>
      /// Called when the plugin is closing.
      /// </summary>
      /// <returns>True if it's ok for the plugin to close.</returns>
      protected override bool OnClosing()
      {
         // The view's answer decides whether the host may close the plugin; false keeps it open.
         return pbView.Close();
      }

      /// <summary>
      /// Called when the plugin is initializing.
      /// </summary>
      /// <returns>True if the initialization was successful.</returns>
      protected override bool OnInitialize()
      {
         // Initialisation succeeds only if the view accepts the host's plugin context.
         return pbView.Initialize(this.PluginContext);
      }

      /// <summary>
      /// Called when the plugin is started.
      /// </summary>
      public override void Start()
      {
         pbView.Start();
      }

      /// <summary>
      /// Called when the language is changed.
      /// </summary>
      protected override void OnLanguageChanged()
      {
      }
   }
}
