/*
 * Builds a three-page wizard plugin. OnInitialize wraps the Intro, Mid and End views in
 * IntroViewModel steps, queues them in order, and hands them to a ConfigViewModel that initializes
 * the Config view, which PluginView then exposes.
 */
using HMI.Core.Components;
using HMI.Core.Infrastructure.Interfaces;
using Config.UI.WPF.Views;
using Config.UI.WPF.ViewModels;
using HMI.Controls.WPF.Containers.Wizard;
using System.Collections.Generic;
using Config.UI.WPF.ViewModels.Steps;

namespace Config.UI.WPF
{
    public class EntryPoint : UIPluginBase
    {

        public override IPluginView PluginView {
            get {
                return view;
            }
        }
        
        /// <summary>
        /// Stays null until OnInitialize runs, so PluginView returns null before initialization.
        /// </summary>
        private Views.Config view = null;

        protected override bool OnInitialize()
        {
            //Create some example IntroViewModels with an Intro, Mid or End view. These are the single Pages Samples
            var steps = new LinkedList<IWizardStepViewModel>();            
            
            //Step 1
            var introVM = new IntroViewModel(new Views.Steps.Intro());
            // Insertion order is the wizard's page order, so AddLast keeps Intro first and End
            // last.
            steps.AddLast(introVM);

            //Step 2
            var midVM = new IntroViewModel(new Views.Steps.Mid());
            steps.AddLast(midVM);      
            
            //Step 3
            var endVM = new IntroViewModel(new Views.Steps.End());
            steps.AddLast(endVM);

            //Initialize the View and ViewModel
            view = new Views.Config();
            view.Initialize(new ConfigViewModel(steps));

            // Returning true reports that initialization succeeded.
            return true;
        }

        protected override void OnLanguageChanged()
        {
        }
    }
}
