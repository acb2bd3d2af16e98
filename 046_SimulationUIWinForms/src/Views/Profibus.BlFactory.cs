/*
 * Builds the business data of the simulated Profibus block from the host context's argument array.
 * The simulation type is parsed from argument ParamSimulationType and picks ProfibusBLDataAI,
 * ProfibusBLDataTOT or ProfibusBLDataAO. The chosen object is filled with the IArgument objects
 * found at the block's Param* indices. Every branch ends by storing the selecting argument as
 * simulationType, and the result is never null.
 */
using System.Linq;
using HMI.Core.Infrastructure.Interfaces;
using Simulation.Business.Interfaces;

namespace Simulation.UI.WinForms.Views
{
    public partial class Profibus
    {
        /// <summary>
        /// Binds the business data of the block that argument 0 selects to the context's arguments,
        /// at the same indices that Initialize reads; an unknown type gets the base data only.
        /// </summary>
        private ProfibusBLData BlFactory(IContext context)
        {
            // Each Param* constant is an index into this array. If any index a branch reads lies
            // beyond the array's end, an IndexOutOfRangeException is thrown and no data is
            // returned.
            IArgument[] args = context.Arguments;
            ProfibusBLData data;
            // int.Parse throws on text that is not an integer. A value of "0" selects AI, "1"
            // selects TOT, "2" selects AO, and any other number, e.g. "7", falls to the default
            // branch.
            switch (int.Parse(args[ParamSimulationType].Value))
            {
                case 0:
                    // Of the three block types, only AI takes an open-ended tail of unit
                    // arguments. With 30 arguments and a first unit index of 28, aiChannelUnits
                    // holds arguments 28 and 29. A first index at or past the end gives an empty
                    // array, not an exception.
                    data = new ProfibusBLDataAI
                    {
                        aiSimulationValue = args[ParamAiSimulationValue],
                        aiSimulationQuality = args[ParamAiSimulationQuality],
                        aiSimulationStatus = args[ParamAiSimulationStatus],
                        aiSimulationEnabled = args[ParamAiSimulationEnabled],
                        aiOut = args[ParamAiOutValue],
                        aiQuality = args[ParamAiQuality],
                        aiStatus = args[ParamAiStatus],
                        aiUnit = args[ParamAiUnit],
                        aiActualMode = args[ParamAiActualMode],
                        aiTargetMode = args[ParamAiTargetMode],
                        aiPvScaleMin = args[ParamAiPvScaleMin],
                        aiPvScaleMax = args[ParamAiPvScaleMax],
                        aiOutScaleMin = args[ParamAiOutScaleMin],
                        aiOutScaleMax = args[ParamAiOutScaleMax],
                        aiHighLimitAlarm = args[ParamAiHighLimitAlarm],
                        aiHighLimitWarning = args[ParamAiHighLimitWarning],
                        aiLowLimitAlarm = args[ParamAiLowLimitAlarm],
                        aiLowLimitWarning = args[ParamAiLowLimitWarning],
                        aiFailSafeMode = args[ParamAiFailSafeMode],
                        aiFailSafeValue = args[ParamAiFailSafeValue],
                        aiChannel = args[ParamAiChannel],
                        // The channel units run from the first unit index to the last argument.
                        aiChannelUnits = args.Skip(ParamAiChannelUnitListFirstIndex).ToArray()
                    };
                    break;
                case 1:
                    // Fifteen fixed arguments and no unit list, unlike AI.
                    data = new ProfibusBLDataTOT
                    {
                        totOutValue = args[ParamTotOutValue],
                        totQuality = args[ParamTotQuality],
                        totStatus = args[ParamTotStatus],
                        totUnit = args[ParamTotUnit],
                        totActualMode = args[ParamTotActualMode],
                        totTargetMode = args[ParamTotTargetMode],
                        totFunction = args[ParamTotFunction],
                        totMode = args[ParamTotMode],
                        totFailSafeMode = args[ParamTotFailSafeMode],
                        totFailSafeValue = args[ParamTotFailSafeValue],
                        totHighLimitAlarm = args[ParamTotHighLimitAlarm],
                        totHighLimitWarning = args[ParamTotHighLimitWarning],
                        totLowLimitAlarm = args[ParamTotLowLimitAlarm],
                        totLowLimitWarning = args[ParamTotLowLimitWarning],
                        totDecimalPoints = args[ParamTotDecimalPoints]
                    };
                    break;
                case 2:
                    // Also fifteen fixed arguments. The scale unit is bound separately from the
                    // output unit.
                    data = new ProfibusBLDataAO
                    {
                        aoOutValue = args[ParamAoOutValue],
                        aoOutQuality = args[ParamAoOutQuality],
                        aoOutStatus = args[ParamAoOutStatus],
                        aoOutUnit = args[ParamAoOutUnit],
                        aoActualMode = args[ParamAoActualMode],
                        aoTargetMode = args[ParamAoTargetMode],
                        aoFailSafeMode = args[ParamAoFailSafeMode],
                        aoFailSafeValue = args[ParamAoFailSafeValue],
                        aoPvScaleMin = args[ParamAoPvScaleMin],
                        aoPvScaleMax = args[ParamAoPvScaleMax],
                        aoPvScaleUnit = args[ParamAoPvScaleUnit],
                        aoOutScaleMin = args[ParamAoOutScaleMin],
                        aoOutScaleMax = args[ParamAoOutScaleMax],
                        aoChannel = args[ParamAoChannel],
                        aoDecimalPoints = args[ParamAoDecimalPoints]
                    };
                    break;
                default:
                    // An unknown type yields a plain ProfibusBLData with only simulationType set,
                    // so callers must not expect any block-specific fields.
                    data = new ProfibusBLData();
                    break;
            }
            // Placed after the switch so every branch, including default, keeps the argument that
            // chose it.
            data.simulationType = args[ParamSimulationType];
            return data;
        }
    }
}
