/*
 * Holds IArgument handles for each parameter of a block, with one subclass per block kind: analog
 * input, analog output and totalizer. The base class supplies the simulationType argument shared
 * by all three kinds. Every field is public and has no initializer, so it stays null until the
 * owning code assigns it. Many field names line up with those in the matching
 * ProfibusSimulationData subclass.
 */
namespace Simulation.Business.Interfaces
{
    public class ProfibusBLData
    {
        /// <summary>
        /// Typed as an IArgument and not as the SimulationType enum, so its value is reached
        /// through that interface.
        /// </summary>
        public HMI.Core.Infrastructure.Interfaces.IArgument simulationType;
    }

    /// <summary>
    /// The fields fall into groups: simulation inputs, the block output with its quality, status
    /// and unit, and the actual and target modes. After those come the scale ranges, the alarm and
    /// warning limits, the fail-safe settings and the channel.
    /// </summary>
    public class ProfibusBLDataAI : ProfibusBLData
    {
        /// <summary>
        /// These four simulation arguments correspond by name to the simulation fields of
        /// ProfibusSimulationValues and ProfibusAISimulationData.
        /// </summary>
        public HMI.Core.Infrastructure.Interfaces.IArgument aiSimulationValue;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiSimulationQuality;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiSimulationStatus;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiSimulationEnabled;

        public HMI.Core.Infrastructure.Interfaces.IArgument aiOut;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiQuality;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiStatus;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiUnit;

        public HMI.Core.Infrastructure.Interfaces.IArgument aiActualMode;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiTargetMode;

        public HMI.Core.Infrastructure.Interfaces.IArgument aiPvScaleMin;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiPvScaleMax;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiOutScaleMin;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiOutScaleMax;

        public HMI.Core.Infrastructure.Interfaces.IArgument aiHighLimitAlarm;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiHighLimitWarning;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiLowLimitAlarm;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiLowLimitWarning;

        public HMI.Core.Infrastructure.Interfaces.IArgument aiFailSafeMode;
        public HMI.Core.Infrastructure.Interfaces.IArgument aiFailSafeValue;

        public HMI.Core.Infrastructure.Interfaces.IArgument aiChannel;
        /// <summary>
        /// This is the only array field in these classes, and its length is not fixed here.
        /// ProfibusAISimulationData holds a single channelUnit instead.
        /// </summary>
        public HMI.Core.Infrastructure.Interfaces.IArgument[] aiChannelUnits;
    }

    /// <summary>
    /// Unlike the AI class, it has no simulation-value, simulation-quality or simulation-status
    /// arguments.
    /// </summary>
    public class ProfibusBLDataAO : ProfibusBLData
    {
        public HMI.Core.Infrastructure.Interfaces.IArgument aoOutValue;
        public HMI.Core.Infrastructure.Interfaces.IArgument aoOutQuality;
        public HMI.Core.Infrastructure.Interfaces.IArgument aoOutStatus;
        public HMI.Core.Infrastructure.Interfaces.IArgument aoOutUnit;

        public HMI.Core.Infrastructure.Interfaces.IArgument aoActualMode;
        public HMI.Core.Infrastructure.Interfaces.IArgument aoTargetMode;

        public HMI.Core.Infrastructure.Interfaces.IArgument aoFailSafeMode;
        public HMI.Core.Infrastructure.Interfaces.IArgument aoFailSafeValue;

        public HMI.Core.Infrastructure.Interfaces.IArgument aoPvScaleMin;
        public HMI.Core.Infrastructure.Interfaces.IArgument aoPvScaleMax;
        /// <summary>
        /// A unit argument for the PV scale appears only in the AO class.
        /// </summary>
        public HMI.Core.Infrastructure.Interfaces.IArgument aoPvScaleUnit;
        public HMI.Core.Infrastructure.Interfaces.IArgument aoOutScaleMin;
        public HMI.Core.Infrastructure.Interfaces.IArgument aoOutScaleMax;

        public HMI.Core.Infrastructure.Interfaces.IArgument aoChannel;
        public HMI.Core.Infrastructure.Interfaces.IArgument aoDecimalPoints;

    }

    /// <summary>
    /// Like the AO class, it holds no simulation-value arguments, and it keeps totFunction and
    /// totMode as two separate arguments.
    /// </summary>
    public class ProfibusBLDataTOT : ProfibusBLData
    {
        public HMI.Core.Infrastructure.Interfaces.IArgument totOutValue;
        public HMI.Core.Infrastructure.Interfaces.IArgument totQuality;
        public HMI.Core.Infrastructure.Interfaces.IArgument totStatus;
        public HMI.Core.Infrastructure.Interfaces.IArgument totUnit;
        public HMI.Core.Infrastructure.Interfaces.IArgument totActualMode;
        public HMI.Core.Infrastructure.Interfaces.IArgument totTargetMode;
        public HMI.Core.Infrastructure.Interfaces.IArgument totFunction;
        public HMI.Core.Infrastructure.Interfaces.IArgument totMode;
        public HMI.Core.Infrastructure.Interfaces.IArgument totFailSafeMode;
        public HMI.Core.Infrastructure.Interfaces.IArgument totFailSafeValue;

        public HMI.Core.Infrastructure.Interfaces.IArgument totHighLimitAlarm;
        public HMI.Core.Infrastructure.Interfaces.IArgument totHighLimitWarning;
        public HMI.Core.Infrastructure.Interfaces.IArgument totLowLimitAlarm;
        public HMI.Core.Infrastructure.Interfaces.IArgument totLowLimitWarning;

        /// <summary>
        /// No field named for decimal points appears in ProfibusTOTSimulationData.
        /// </summary>
        public HMI.Core.Infrastructure.Interfaces.IArgument totDecimalPoints;
    }
}
