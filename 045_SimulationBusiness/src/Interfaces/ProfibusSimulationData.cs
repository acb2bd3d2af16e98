/*
 * Plain value holders for the results of a read, one subclass per block kind. The base class is
 * empty, so code receiving it through ReadSimulationDataResultCallback must test and cast to the
 * right subclass before reading any field. Modes, qualities, statuses and units are kept as raw
 * ints.
 */
namespace Simulation.Business.Interfaces
{
    public class ProfibusSimulationData
    {
    }

    /// <summary>
    /// Only this subclass carries simulation fields, along with scale ranges, limits, fail-safe
    /// settings and the channel.
    /// </summary>
    public class ProfibusAISimulationData : ProfibusSimulationData
    {
        public double simulationValue;
        public int simulationQuality;
        public int simulationStatus;
        public int simulationEnabled;

        public double aiOut;
        public int aiQuality;
        public int aiStatus;
        public int aiUnit;

        public int actualMode;
        public int targetMode;

        public double pvScaleMin;
        public double pvScaleMax;
        public double outScaleMin;
        public double outScaleMax;

        public double highLimitAlarm;
        public double highLimitWarning;
        public double lowLimitWarning;
        public double lowLimitAlarm;

        public int failSafeMode;
        public double failSafeValue;

        public int channel;
        /// <summary>
        /// This is a single value, while ProfibusBLDataAI holds an array of channel-unit arguments.
        /// </summary>
        public int channelUnit;
    }

    public class ProfibusTOTSimulationData : ProfibusSimulationData
    {
        public double totOut;
        public int totQuality;
        public int totStatus;
        public int totUnit;

        public int actualMode;
        public int targetMode;

        /// <summary>
        /// These two fields come from the separate totFunction and totMode arguments.
        /// </summary>
        public int totalizerFunction;
        public int totalizerMode;

        public int failSafeMode;
        public double failSafeValue;

        public double highLimitAlarm;
        public double highLimitWarning;
        public double lowLimitWarning;
        public double lowLimitAlarm;
    }

    /// <summary>
    /// It has scale and channel fields but no alarm or warning limits and no simulation fields.
    /// </summary>
    public class ProfibusAOSimulationData : ProfibusSimulationData
    {
        public double aoOut;
        public int aoQuality;
        public int aoStatus;
        public int aoUnit;

        public int actualMode;
        public int targetMode;

        public int failSafeMode;
        public double failSafeValue;

        public double pvScaleMin;
        public double pvScaleMax;
        public double outScaleMin;
        public double outScaleMax;

        public int channel;
        public int channelUnit;
    }
}
