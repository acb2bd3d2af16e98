using System;
using System.Collections.Generic;
using System.Windows.Forms;
using HMI.Core.Infrastructure.Interfaces;
using Simulation.UI.WinForms.ViewModels;
using Simulation.UI.WinForms.ViewModels.Interfaces;
using Simulation.Business;
using Simulation.Business.Interfaces;
using Simulation.UI.WinForms.Controls.Profibus;

namespace Simulation.UI.WinForms.Views
{
    /// <summary>
    /// The Profibus Simulation
    /// </summary>
    public partial class Profibus : UserControl, IPluginView
    {
        #region Constants

        /// <summary>
        /// Indicates the type og simulation
        /// </summary>
        const int ParamSimulationType = 0;

        /// <summary>
        /// The analog input simulation value
        /// </summary>
        const int ParamAiSimulationValue = 1;

        /// <summary>
        /// The analog input simulation quality
        /// </summary>
        const int ParamAiSimulationQuality = 2;

        /// <summary>
        /// The analog input simulation status
        /// </summary>
        const int ParamAiSimulationStatus = 3;

        /// <summary>
        /// The analog input simulation enabled state
        /// </summary>
        const int ParamAiSimulationEnabled = 4;

        /// <summary>
        /// The analog input unit
        /// </summary>
        const int ParamAiUnit = 5;

        /// <summary>
        /// The analog input OUT value
        /// </summary>
        const int ParamAiOutValue = 6;

        /// <summary>
        /// The analog input OUT quality
        /// </summary>
        const int ParamAiQuality = 7;

        /// <summary>
        /// The analog input OUT status
        /// </summary>
        const int ParamAiStatus = 8;

        /// <summary>
        /// The analog input actual mode
        /// </summary>
        const int ParamAiActualMode = 9;

        /// <summary>
        /// The analog input target mode
        /// </summary>
        const int ParamAiTargetMode = 10;

        /// <summary>
        /// The analog input fail safe mode
        /// </summary>
        const int ParamAiFailSafeMode = 11;

        /// <summary>
        /// The analog input fail safe value
        /// </summary>
        const int ParamAiFailSafeValue = 12;

        /// <summary>
        /// The analog input PV scale min value
        /// </summary>
        const int ParamAiPvScaleMin = 13;

        /// <summary>
        /// The analog input PV scale max value
        /// </summary>
        const int ParamAiPvScaleMax = 14;

        /// <summary>
        /// The analog input OUT scale min value
        /// </summary>
        const int ParamAiOutScaleMin = 15;

        /// <summary>
        /// The analog input OUT scale max value
        /// </summary>
        const int ParamAiOutScaleMax = 16;

        /// <summary>
        /// The analog input high limit alarm value
        /// </summary>
        const int ParamAiHighLimitAlarm = 17;

        /// <summary>
        /// The analog input high limit warning value
        /// </summary>
        const int ParamAiHighLimitWarning = 18;

        /// <summary>
        /// The analog input low limit alarm value
        /// </summary>
        const int ParamAiLowLimitAlarm = 19;

        /// <summary>
        /// The analog input low limit warning value
        /// </summary>
        const int ParamAiLowLimitWarning = 20;

        /// <summary>
        /// Analog Input channel
        /// </summary>
        const int ParamAiChannel = 21;

        /// <summary>
        /// Analog output decimalpoints
        /// </summary>
        const int ParamAiOutDecimalPoints = 22;

        /// <summary>
        /// Analog input channel decimalpoints
        /// </summary>
        const int ParamAiDecimalPoints = 23;

        /// <summary>
        /// First analog input channel unit
        /// </summary>
        const int ParamAiChannelUnitListFirstIndex = 24;

        /// <summary>
        /// The totalizer OUT value
        /// </summary>
        const int ParamTotOutValue = 1;

        /// <summary>
        /// The totalizer OUT quality
        /// </summary>
        const int ParamTotQuality = 2;

        /// <summary>
        /// The totalizer OUT status
        /// </summary>
        const int ParamTotStatus = 3;

        /// <summary>
        /// The totalizer OUT unit
        /// </summary>
        const int ParamTotUnit = 4;

        /// <summary>
        /// The totalizer actual mode
        /// </summary>
        const int ParamTotActualMode = 5;

        /// <summary>
        /// The totalizer target mode
        /// </summary>
        const int ParamTotTargetMode = 6;

        /// <summary>
        /// The totalizer function
        /// </summary>
        const int ParamTotFunction = 7;

        /// <summary>
        /// The totalizer mode
        /// </summary>
        const int ParamTotMode = 8;

        /// <summary>
        /// The totalizer fail safe mode
        /// </summary>
        const int ParamTotFailSafeMode = 9;

        /// <summary>
        /// The totalizer fail safe value
        /// </summary>
        const int ParamTotFailSafeValue = 10;

        /// <summary>
        /// The totalizer high limit alarm value
        /// </summary>
        const int ParamTotHighLimitAlarm = 11;

        /// <summary>
        /// The totalizer high limit warning value
        /// </summary>
        const int ParamTotHighLimitWarning = 12;

        /// <summary>
        /// The totalizer low limit alarm value
        /// </summary>
        const int ParamTotLowLimitAlarm = 13;

        /// <summary>
        /// The totalizer low limit warning value
        /// </summary>
        const int ParamTotLowLimitWarning = 14;

        /// <summary>
        /// The totalizer output decimalpoints
        /// </summary>
        const int ParamTotDecimalPoints = 15;

        /// <summary>
        /// The analog output OUT value
        /// </summary>
        const int ParamAoOutValue = 1;

        /// <summary>
        /// The analog output OUT quality
        /// </summary>
        const int ParamAoOutQuality = 2;

        /// <summary>
        /// The analog output OUT status
        /// </summary>
        const int ParamAoOutStatus = 3;

        /// <summary>
        /// The analog output OUT unit
        /// </summary>
        const int ParamAoOutUnit = 4;

        /// <summary>
        /// The analog output actual mode
        /// </summary>
        const int ParamAoActualMode = 5;

        /// <summary>
        /// The analog output target mode
        /// </summary>
        const int ParamAoTargetMode = 6;

        /// <summary>
        /// The analog output fail safe mode
        /// </summary>
        const int ParamAoFailSafeMode = 7;

        /// <summary>
        /// The analog output fail safe value
        /// </summary>
        const int ParamAoFailSafeValue = 8;

        /// <summary>
        /// The analog output PV scale min value
        /// </summary>
        const int ParamAoPvScaleMin = 9;

        /// <summary>
        /// The analog output PV scale max value
        /// </summary>
        const int ParamAoPvScaleMax = 10;

        /// <summary>
        /// The analog output PV scale unit
        /// </summary>
        const int ParamAoPvScaleUnit = 11;

        /// <summary>
        /// The analog output OUT scale min value
        /// </summary>
        const int ParamAoOutScaleMin = 12;

        /// <summary>
        /// The analog output OUT scale max value
        /// </summary>
        const int ParamAoOutScaleMax = 13;

        /// <summary>
        /// The analog output channel
        /// </summary>
        const int ParamAoChannel = 14;

        /// <summary>
        /// The analog output decimalpoints
        /// </summary>
        const int ParamAoDecimalPoints = 15;

        #endregion Constants

        #region Fields
        /// <summary>
        /// The presentation
        /// </summary>
        private Control presentation = null;

        /// <summary>
        /// The control name
        /// </summary>
        private string controlName = "Simulation";
        #endregion Fields

        #region Constructor

        /// <summary>
        /// Profibus Constructor
        /// </summary>
        public Profibus()
        {
            InitializeComponent();
        }
        #endregion Constructor

        #region Properties
        /// <summary>
        ///     <ProValue_TranslationSummary>
        ///          Returns / sets a Boolean value indicating wether the Plugin is enabled or disabled
        ///     </ProValue_TranslationSummary>
        /// </summary>
        public bool IsEnabled
        {
            get;
            set;
        }
        #endregion Properties

        #region Methods

        /// <summary>
        /// Initializes the UI
        /// </summary>
        /// <param name="context">The context</param>
        /// <returns>True, if successful</returns>
        public bool Initialize(IContext context)
        {
            // The business layer is created once, before the block type is known, and handed to
            // whichever presentation the switch creates.
            ProfibusBLData data = BlFactory(context);
            IProfibusBL business = new ProfibusBL(context, data);

            // Argument 0 selects the block type: 0 analog input, 1 totalizer, 2 analog output. The
            // index constants of the three types overlap: index 1 is the AI simulation value, the
            // totalizer OUT value and the AO OUT value. So the meaning of every other argument
            // depends on this value. Non-numeric text throws FormatException from int.Parse.
            int simulationType = int.Parse(context.Arguments[ParamSimulationType].Value);

            switch (simulationType)
            {
                // Arguments 1 to 24 are read as analog input parameters. Several arguments serve
                // twice: their ValuesDictionary becomes a choice list and their Value becomes the
                // starting selection.
                case 0: // AI PlugIn

                    ProfibusAISimulationInitializationData aiInitializationData = new ProfibusAISimulationInitializationData();

                    // Each list is a rows-by-2 array from ConvertList. The unit argument also
                    // supplies the starting aiUnit below.
                    aiInitializationData.unitList = ConvertList(context.Arguments[ParamAiUnit].ValuesDictionary);
                    aiInitializationData.qualityList = ConvertList(context.Arguments[ParamAiSimulationQuality].ValuesDictionary);
                    aiInitializationData.statusList = ConvertList(context.Arguments[ParamAiSimulationStatus].ValuesDictionary);
                    aiInitializationData.simulationEnabledList = ConvertList(context.Arguments[ParamAiSimulationEnabled].ValuesDictionary);
                    aiInitializationData.modeList = ConvertList(context.Arguments[ParamAiTargetMode].ValuesDictionary);
                    aiInitializationData.failSafeModeList = ConvertList(context.Arguments[ParamAiFailSafeMode].ValuesDictionary);
                    // Analog input keeps two separate precisions, one for OUT values and one for
                    // channel values.
                    aiInitializationData.decimalPointsOut = int.Parse(context.Arguments[ParamAiOutDecimalPoints].Value);
                    aiInitializationData.decimalPoints = int.Parse(context.Arguments[ParamAiDecimalPoints].Value);

                    // The starting data set is built from each argument's Value, indexed by the
                    // same constants as the lists above.
                    aiInitializationData.initialDataSet = new ProfibusAISimulationData();
                    aiInitializationData.initialDataSet.actualMode = int.Parse(context.Arguments[ParamAiActualMode].Value);
                    // double.Parse(string) uses the current culture, so the argument text must use
                    // that culture's decimal separator. Under a culture whose decimal separator is
                    // a comma and group separator a dot, "1.5" is read as 15.
                    aiInitializationData.initialDataSet.aiOut = double.Parse(context.Arguments[ParamAiOutValue].Value);
                    aiInitializationData.initialDataSet.aiQuality = int.Parse(context.Arguments[ParamAiQuality].Value);
                    aiInitializationData.initialDataSet.aiStatus = int.Parse(context.Arguments[ParamAiStatus].Value);
                    aiInitializationData.initialDataSet.aiUnit = int.Parse(context.Arguments[ParamAiUnit].Value);
                    aiInitializationData.initialDataSet.channel = int.Parse(context.Arguments[ParamAiChannel].Value);
                    // Only the first channel unit argument, index 24, is read, and only its Value.
                    // It gives the starting channel unit.
                    aiInitializationData.initialDataSet.channelUnit = int.Parse(context.Arguments[ParamAiChannelUnitListFirstIndex].Value);
                    aiInitializationData.initialDataSet.failSafeMode = int.Parse(context.Arguments[ParamAiFailSafeMode].Value);
                    aiInitializationData.initialDataSet.failSafeValue = double.Parse(context.Arguments[ParamAiFailSafeValue].Value);
                    aiInitializationData.initialDataSet.highLimitAlarm = double.Parse(context.Arguments[ParamAiHighLimitAlarm].Value);
                    aiInitializationData.initialDataSet.highLimitWarning = double.Parse(context.Arguments[ParamAiHighLimitWarning].Value);
                    aiInitializationData.initialDataSet.lowLimitAlarm = double.Parse(context.Arguments[ParamAiLowLimitAlarm].Value);
                    aiInitializationData.initialDataSet.lowLimitWarning = double.Parse(context.Arguments[ParamAiLowLimitWarning].Value);
                    aiInitializationData.initialDataSet.outScaleMax = double.Parse(context.Arguments[ParamAiOutScaleMax].Value);
                    aiInitializationData.initialDataSet.outScaleMin = double.Parse(context.Arguments[ParamAiOutScaleMin].Value);
                    aiInitializationData.initialDataSet.pvScaleMax = double.Parse(context.Arguments[ParamAiPvScaleMax].Value);
                    aiInitializationData.initialDataSet.pvScaleMin = double.Parse(context.Arguments[ParamAiPvScaleMin].Value);
                    aiInitializationData.initialDataSet.simulationEnabled = int.Parse(context.Arguments[ParamAiSimulationEnabled].Value);
                    aiInitializationData.initialDataSet.simulationQuality = int.Parse(context.Arguments[ParamAiSimulationQuality].Value);
                    aiInitializationData.initialDataSet.simulationStatus = int.Parse(context.Arguments[ParamAiSimulationStatus].Value);
                    aiInitializationData.initialDataSet.simulationValue = double.Parse(context.Arguments[ParamAiSimulationValue].Value);
                    aiInitializationData.initialDataSet.targetMode = int.Parse(context.Arguments[ParamAiTargetMode].Value);

                    // The presentation is held as a Control so Start can dock it. The interface
                    // cast is needed to reach Initialize, which receives the shared business layer
                    // and the host's text table and environment.
                    presentation = new ProfibusAIUI();
                    ((IProfibusAIUI)presentation).Initialize(business, aiInitializationData, context.TextTable, context.Environment);
                    break;
                // Totalizer arguments 1 to 15. There is no simulation-enabled list, and a single
                // decimal point setting is used.
                case 1: // TOT PlugIn

                    ProfibusTOTSimulationInitializationData totalizerInitializationData = new ProfibusTOTSimulationInitializationData();

                    totalizerInitializationData.unitList = ConvertList(context.Arguments[ParamTotUnit].ValuesDictionary);
                    totalizerInitializationData.qualityList = ConvertList(context.Arguments[ParamTotQuality].ValuesDictionary);
                    totalizerInitializationData.statusList = ConvertList(context.Arguments[ParamTotStatus].ValuesDictionary);
                    totalizerInitializationData.modeList = ConvertList(context.Arguments[ParamTotActualMode].ValuesDictionary);
                    totalizerInitializationData.totalizerFunctionList = ConvertList(context.Arguments[ParamTotFunction].ValuesDictionary);
                    totalizerInitializationData.totalizerModeList = ConvertList(context.Arguments[ParamTotMode].ValuesDictionary);
                    totalizerInitializationData.failSafeModeList = ConvertList(context.Arguments[ParamTotFailSafeMode].ValuesDictionary);

                    totalizerInitializationData.initialDataSet = new ProfibusTOTSimulationData();
                    totalizerInitializationData.initialDataSet.totOut = double.Parse(context.Arguments[ParamTotOutValue].Value);
                    totalizerInitializationData.initialDataSet.totQuality = int.Parse(context.Arguments[ParamTotQuality].Value);
                    totalizerInitializationData.initialDataSet.totStatus = int.Parse(context.Arguments[ParamTotStatus].Value);
                    totalizerInitializationData.initialDataSet.totUnit = int.Parse(context.Arguments[ParamTotUnit].Value);
                    totalizerInitializationData.initialDataSet.actualMode = int.Parse(context.Arguments[ParamTotActualMode].Value);
                    totalizerInitializationData.initialDataSet.targetMode = int.Parse(context.Arguments[ParamTotTargetMode].Value);
                    totalizerInitializationData.initialDataSet.totalizerFunction = int.Parse(context.Arguments[ParamTotFunction].Value);
                    totalizerInitializationData.initialDataSet.totalizerMode = int.Parse(context.Arguments[ParamTotMode].Value);
                    totalizerInitializationData.initialDataSet.failSafeMode = int.Parse(context.Arguments[ParamTotFailSafeMode].Value);
                    totalizerInitializationData.initialDataSet.failSafeValue = double.Parse(context.Arguments[ParamTotFailSafeValue].Value);
                    totalizerInitializationData.initialDataSet.highLimitAlarm = double.Parse(context.Arguments[ParamTotHighLimitAlarm].Value);
                    totalizerInitializationData.initialDataSet.highLimitWarning = double.Parse(context.Arguments[ParamTotHighLimitWarning].Value);
                    totalizerInitializationData.initialDataSet.lowLimitWarning = double.Parse(context.Arguments[ParamTotLowLimitWarning].Value);
                    totalizerInitializationData.initialDataSet.lowLimitAlarm = double.Parse(context.Arguments[ParamTotLowLimitAlarm].Value);

                    totalizerInitializationData.decimalPoints = int.Parse(context.Arguments[ParamTotDecimalPoints].Value);

                    presentation = new ProfibusTOTUI();
                    ((IProfibusTOTUI)presentation).Initialize(business, totalizerInitializationData, context.TextTable, context.Environment);
                    break;
                // Analog output arguments 1 to 15. Only this type gets a channel choice list,
                // built from the same argument that gives the starting channel.
                case 2: // AO PlugIn

                    ProfibusAOSimulationInitializationData aoInitializationData = new ProfibusAOSimulationInitializationData();

                    aoInitializationData.unitList = ConvertList(context.Arguments[ParamAoOutUnit].ValuesDictionary);
                    aoInitializationData.qualityList = ConvertList(context.Arguments[ParamAoOutQuality].ValuesDictionary);
                    aoInitializationData.statusList = ConvertList(context.Arguments[ParamAoOutStatus].ValuesDictionary);
                    aoInitializationData.modeList = ConvertList(context.Arguments[ParamAoActualMode].ValuesDictionary);
                    aoInitializationData.failSafeModeList = ConvertList(context.Arguments[ParamAoFailSafeMode].ValuesDictionary);
                    aoInitializationData.channelList = ConvertList(context.Arguments[ParamAoChannel].ValuesDictionary);

                    aoInitializationData.initialDataSet = new ProfibusAOSimulationData();
                    aoInitializationData.initialDataSet.aoOut = double.Parse(context.Arguments[ParamAoOutValue].Value);
                    aoInitializationData.initialDataSet.aoQuality = int.Parse(context.Arguments[ParamAoOutQuality].Value);
                    aoInitializationData.initialDataSet.aoStatus = int.Parse(context.Arguments[ParamAoOutStatus].Value);
                    aoInitializationData.initialDataSet.aoUnit = int.Parse(context.Arguments[ParamAoOutUnit].Value);
                    aoInitializationData.initialDataSet.actualMode = int.Parse(context.Arguments[ParamAoActualMode].Value);
                    aoInitializationData.initialDataSet.targetMode = int.Parse(context.Arguments[ParamAoTargetMode].Value);
                    aoInitializationData.initialDataSet.failSafeMode = int.Parse(context.Arguments[ParamAoFailSafeMode].Value);
                    aoInitializationData.initialDataSet.failSafeValue = double.Parse(context.Arguments[ParamAoFailSafeValue].Value);
                    aoInitializationData.initialDataSet.pvScaleMin = double.Parse(context.Arguments[ParamAoPvScaleMin].Value);
                    aoInitializationData.initialDataSet.pvScaleMax = double.Parse(context.Arguments[ParamAoPvScaleMax].Value);
                    // The starting channel unit comes from the PV scale unit argument; no choice
                    // list is built from that argument.
                    aoInitializationData.initialDataSet.channelUnit = int.Parse(context.Arguments[ParamAoPvScaleUnit].Value);
                    aoInitializationData.initialDataSet.outScaleMin = double.Parse(context.Arguments[ParamAoOutScaleMin].Value);
                    aoInitializationData.initialDataSet.outScaleMax = double.Parse(context.Arguments[ParamAoOutScaleMax].Value);
                    aoInitializationData.initialDataSet.channel = int.Parse(context.Arguments[ParamAoChannel].Value);

                    aoInitializationData.decimalPoints = int.Parse(context.Arguments[ParamAoDecimalPoints].Value);

                    presentation = new ProfibusAOUI();
                    ((IProfibusAOUI)presentation).Initialize(business, aoInitializationData, context.TextTable, context.Environment);
                    break;
                default:
                    // Any other type fails initialization with an exception rather than by
                    // returning false, and presentation stays null.
                    throw new Exception("Simulation.Initialize: Unknown Simulation Type " + context.Arguments[ParamSimulationType].Value);
            }

            // Every failure above throws: an index outside the arguments, unparseable text or an
            // unknown type. So true is the only value returned.
            return true;
        }

        /// <summary>
        /// Start the Plugin
        /// </summary>
        public void Start()
        {
            // Start relies on a successful Initialize having set presentation. Docking to Fill
            // makes the presentation resize with this control.
            Controls.Add(presentation);
            presentation.Dock = DockStyle.Fill;
        }

        /// <summary>
        /// Close the Plugin
        /// </summary>
        /// <returns></returns>
        public bool Close()
        {
            presentation = null;

            return true;
        }

        /// <summary>
        /// Converts a dictionary into a two dimensional array
        /// </summary>
        /// <param name="valueList">Dictionary</param>
        /// <returns>Two dimensional array</returns>
        private string[,] ConvertList(IDictionary<string, KeyValuePair<string, string>> valueList)
        {
            // One row per entry, in the order the dictionary enumerates. The outer key is dropped
            // and the inner pair fills the two columns. Example: { "x" → ("k1","v1"), "y" →
            // ("k2","v2") } gives rows ["k1","v1"] and ["k2","v2"]. An empty dictionary gives a
            // 0-by-2 array; a null one throws NullReferenceException at Count.
            string[,] list = new string[valueList.Count, 2];
            int i = 0;

            foreach (KeyValuePair<string, KeyValuePair<string, string>> keyValuePair in valueList)
            {
                list[i, 0] = keyValuePair.Value.Key;
                list[i, 1] = keyValuePair.Value.Value;

                i++;
            }

            return list;
        }
        #endregion Methods
    }
}
