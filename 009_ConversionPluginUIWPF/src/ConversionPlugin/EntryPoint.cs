/*
 * Hosts the conversion plugin inside the HMI shell. It declares that it needs the HART contract,
 * builds the business layer from the plugin context, and assembles the three-step wizard (mode,
 * units, conversion) with its view models behind a single main view. The sensor and output unit
 * lists are built once and handed to every page, so a unit picked on one page is the same object
 * the other pages see. Closing is refused while the device is busy, and extra text resources are
 * loaded for localization.
 */
using ConversionPlugin.Business;
using ConversionPlugin.Contract.HART;
using ConversionPlugin.UI.WPF.Views;
using ConversionPlugin.UI.WPF.Views.Steps;
using ConversionPlugin.UI.WPF.ViewsModels;
using ConversionPlugin.UI.WPF.ViewsModels.Steps;
using HMI.Core.Components;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ConversionPlugin
{
	public class EntryPoint : UIPluginBase
	{
		IBusiness business;
		MainViewModel mainViewModel;
		MainView mainView;

		/// <summary>
		/// The view is created here rather than in OnInitialize, so PluginView returns it even
		/// before initialization has run.
		/// </summary>
		public EntryPoint() 
		{
			mainView = new MainView();
		}

		public IBusiness Business
		{
			get { return business; }
		}

		public override IPluginView PluginView
		{
			get { return mainView; }
		}

		/// <summary>
		/// Only the HART bus has a contract; every other bus yields null.
		/// </summary>
		public override Type GetRequiredContractType(BusType bus)
		{
			if (bus == BusType.HART)
			{
				return typeof(IHartHmiContract);
			}
			else
			{
				return null;
			}
		}

		protected override bool OnInitialize() 
		{
            // Every view model built below takes this business object, so it has to exist first.
            business = BusinessFactory.CreateBusiness(this.PluginContext);

            var sensorUnits = new MeasurementUnitClassesViewModel(business.Contract.SensorUnits, business.TextTable);
            var outputUnits = new MeasurementUnitClassesViewModel(business.Contract.OutputUnits, business.TextTable);
            
            // Preselects the class and unit that match the values stored in the table; if no unit
            // matches, Select returns false and the first class with its first unit stays
            // selected.
            sensorUnits.Select(business.Table.Units.SensorValue);
            outputUnits.Select(business.Table.Units.OutputValue);

            var modePage = new ModeWizardPage();
            var modePageModel = new ModeWizardPageModel(modePage, business, sensorUnits, outputUnits);
            modePage.DataContext = modePageModel;

            // Units page
            var unitsPage = new UnitsWizardPage();
            var unitsPageModel = new UnitsWizardPageModel(unitsPage, business, sensorUnits, outputUnits);
            unitsPage.DataContext = unitsPageModel;

            // Conversion page
            var conversionPage = new ConversionWizardPage();
            var conversionPageModel = new ConversionWizardPageModel(conversionPage, business, sensorUnits, outputUnits, false);
            conversionPage.DataContext = conversionPageModel;

            // ConversionWizard
            var conversionWizardModel = new ConversionWizardModel(modePageModel, unitsPageModel, conversionPageModel, business);
            var conversionWizard = new ConversionWizard();
            conversionWizard.DataContext = conversionWizardModel;

            mainViewModel = new MainViewModel(conversionWizard, conversionWizardModel, business);
            mainView.DataContext = mainViewModel;

			return true;
		}

		public override void Start() { }

        protected override bool OnClosing()
		{
            // A busy device vetoes closing and shows a notification instead; the null check skips
            // the busy test when the business object has not been created.
            if (business != null && business.Device.IsBusy())
            {
                mainViewModel.ShowDeviceBusyNotification();
                return false;
            }
			// The null-conditional call skips cleanup when the main view model was never built.
			mainViewModel?.Close();
			return true;
		}

		protected override void OnLanguageChanged()
		{
            mainViewModel.OnLanguageChanged();
		}

		protected override void OnContractUpdated() { }

        protected override void LoadInternationalization()
        {
            base.LoadInternationalization();

            // Loads the plugin's own text resources, selected by the given name, on top of those
            // loaded by the base class.
            List<Stream> tableStreamResources = base.GetAssemblyStreamResources("ConversionChartTable.UI.WPF");

            base.PluginContext.TextTable.LoadFromResources(tableStreamResources.ToArray());
        }
	}
}
