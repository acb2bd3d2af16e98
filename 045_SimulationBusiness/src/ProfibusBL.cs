/*
 * Runs simulation reads and writes for one function block, chosen by the numeric text in
 * blData.simulationType (0 AI, 1 totalizer, 2 AO), through the context's asynchronous device
 * communication. A read requests all of the block's arguments at once. It copies the returned
 * texts back into blData's arguments by communication id, parses them into a new simulation data
 * object and passes that to the read callback. A write is a chain of completions: write the target
 * mode, read the actual mode back and compare it, then write the values that the requested mode
 * calls for, and report through the write callback. The shared state field lets only one operation
 * run at a time, and the finishing paths reset it to DoNothing before calling back.
 */
using Simulation.Business.Interfaces;
using HMI.Core.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;
using HMI.Core.Infrastructure.DeviceAccess;

namespace Simulation.Business
{
    /// <summary>
    /// One instance serves one blData object. The private fields carry a single operation's
    /// progress from one asynchronous completion to the next, so the instance can only handle one
    /// read or one write at a time.
    /// </summary>
    public class ProfibusBL : IProfibusBL
    {
        // Identifies the first dimension of the channelUnitList. Do not touch. Has to be set to 0.
        private const int dim0 = 0;

        // Identifies the second dimension of the channelUnitList. Do not touch. Has to be set to 1.
        private const int dim1 = 1;

        // Identifies the automatic target Mode which is automatic an target mode manuell and target mode off service
        private const int targetModeAutomatic = 8;

        // Identifies the manual target Mode which is only manual and target mode off service
        private const int targetModeManual = 16;

        // Identifies the manual target Mode which is only out of service
        private const int targetModeOutOfService = 128;

        /// <summary>
        /// Despite the trailing comment, this is not a separate copy. WriteSimulationValues assigns
        /// blData cast to the AI type, so it is the same object as blData. ReReadTargetMode and
        /// WriteSimulationValuesStep2 use it to reach the arguments whose Value texts were filled
        /// for the write. It stays null until the first AI write.
        /// </summary>
        private ProfibusBLDataAI aiToWrite; // Local functionblock copy for writing process
        /// <summary>
        /// Same role for the AO block. It is assigned only in the AO branch of
        /// WriteSimulationValues and refers to blData itself.
        /// </summary>
        private ProfibusBLDataAO aoToWrite; // Local functionblock copy for writing process
        /// <summary>
        /// Same role for the totalizer block. It is assigned only in the totalizer branch of
        /// WriteSimulationValues and refers to blData itself.
        /// </summary>
        private ProfibusBLDataTOT totToWrite; // Local functionblock copy for writing process
        /// <summary>
        /// Set from the requested target mode when a write starts. After the mode write it is
        /// compared, as its ToString() text, against the actual mode read back from the device
        /// before the simulation values are written.
        /// </summary>
        private int targetModeToValidate; // Validation value to check if writing process was successfull

        /// <summary>
        /// Tracks which asynchronous step is pending. A read goes DoNothing, Reading, DoNothing. A
        /// write goes DoNothing, WritingStep1, ReReading, WritingStep2, DoNothing. A failure at any
        /// step drops straight back to DoNothing.
        /// </summary>
        private enum StateMachine
        {
            DoNothing,
            Reading,
            WritingStep1,
            /// <summary>
            /// Keeps the actual-mode read of a write apart from an ordinary read, because both
            /// complete through ReadRequestSucceeded.
            /// </summary>
            ReReading,
            WritingStep2
        }
        /// <summary>
        /// Both public entry points reject a new request unless this is DoNothing. The completion
        /// handlers read it to decide what a finished request belonged to; for example,
        /// OnWriteRequestSucceded starts the re-read only in WritingStep1.
        /// </summary>
        StateMachine state;

        /// <summary>
        /// Supplies DeviceAccess.OnlineAccess.DeviceCommunication, through which all reads and
        /// writes of this class are sent.
        /// </summary>
        private IContext context;
        /// <summary>
        /// Holds the block arguments and simulationType. Its runtime type must match
        /// simulationType: ProfibusBLDataAI for 0, ProfibusBLDataTOT for 1, ProfibusBLDataAO for 2.
        /// Otherwise the casts in the read and write paths throw InvalidCastException.
        /// </summary>
        private ProfibusBLData blData;

        // Callbackdelegate
        private ReadSimulationDataResultCallback resultReadCallback;

        // Callbackdelegate
        private WriteSimulationValuesResultCallback resultWriteCallback;

        /// <summary>
        /// Starts idle, so the first ReadSimulationData or WriteSimulationValues call is accepted.
        /// The same blData is used for every later request and is updated in place by reads and
        /// writes.
        /// </summary>
        public ProfibusBL(IContext context, ProfibusBLData blData)
        {
            this.context = context;
            this.blData = blData;
            state = StateMachine.DoNothing;
        }

        /// <summary>
        /// Reads every AI argument in a single request. The list must contain each argument that
        /// SynchronizeAiData later looks up, because that lookup throws when a communication id is
        /// missing from the results. With three channel units the request holds 21 fixed arguments
        /// plus 3, so 24 in all.
        /// </summary>
        private void ReadAnalogInputData()
        {
            // Type cast datacontainer argument
            ProfibusBLDataAI dcArguments = (ProfibusBLDataAI)blData;
            // Create List to read argument from DC
            List<IArgument> argumentsToRead = new List<IArgument>();
            // Add all needed arguments of DC from blData to list
            argumentsToRead.Add(dcArguments.aiSimulationValue);
            argumentsToRead.Add(dcArguments.aiSimulationQuality);
            argumentsToRead.Add(dcArguments.aiSimulationStatus);
            argumentsToRead.Add(dcArguments.aiSimulationEnabled);
            argumentsToRead.Add(dcArguments.aiOut);
            argumentsToRead.Add(dcArguments.aiQuality);
            argumentsToRead.Add(dcArguments.aiStatus);
            argumentsToRead.Add(dcArguments.aiUnit);
            argumentsToRead.Add(dcArguments.aiActualMode);
            argumentsToRead.Add(dcArguments.aiTargetMode);
            argumentsToRead.Add(dcArguments.aiPvScaleMin);
            argumentsToRead.Add(dcArguments.aiPvScaleMax);
            argumentsToRead.Add(dcArguments.aiOutScaleMin);
            argumentsToRead.Add(dcArguments.aiOutScaleMax);
            argumentsToRead.Add(dcArguments.aiHighLimitAlarm);
            argumentsToRead.Add(dcArguments.aiHighLimitWarning);
            argumentsToRead.Add(dcArguments.aiLowLimitAlarm);
            argumentsToRead.Add(dcArguments.aiLowLimitWarning);
            argumentsToRead.Add(dcArguments.aiFailSafeMode);
            argumentsToRead.Add(dcArguments.aiFailSafeValue);
            argumentsToRead.Add(dcArguments.aiChannel);
            // All channel units are requested, not just the one for the active channel. The
            // channel only becomes known when this same read returns, and ReadAiSucceded then
            // picks one unit by index.
            for (int i = 0; i < dcArguments.aiChannelUnits.Length; i++)
            {
                argumentsToRead.Add(dcArguments.aiChannelUnits[i]);
            }
            // With state still Reading, a successful result goes to the full-read branch of
            // ReadRequestSucceeded. Any other status ends the read through ReturnReadFailure.
            context.DeviceAccess.OnlineAccess.DeviceCommunication.ReadAsync(argumentsToRead, new ReadRequestCompleted((readResults, overallReadStatus) =>
            {
                if (overallReadStatus == RequestStatus.Success)
                {
                    // The results are gathered into an array because ReadRequestSucceeded and
                    // GetValueByCommId both take ArgumentResult[].
                    List<ArgumentResult> internreadResults = new List<ArgumentResult>();

                    foreach (ArgumentResult item in readResults)
                    {
                        internreadResults.Add(item);
                    }
                    ReadRequestSucceeded(internreadResults.ToArray());
                }
                else
                {
                    ReturnReadFailure();
                }
            }), -1, null);
        }

        /// <summary>
        /// Same pattern as the AI read, with the 14 totalizer arguments and no channel-unit list.
        /// Each argument that SynchronizeTotData looks up must be in this list.
        /// </summary>
        private void ReadTotalizerData()
        {
            // Type cast argument data
            ProfibusBLDataTOT dcArguments = (ProfibusBLDataTOT)blData;
            // Create List to read argument from DC
            List<IArgument> argumentsToRead = new List<IArgument>();
            // Add all needed arguments of DC from blData to list
            argumentsToRead.Add(dcArguments.totOutValue);
            argumentsToRead.Add(dcArguments.totQuality);
            argumentsToRead.Add(dcArguments.totStatus);
            argumentsToRead.Add(dcArguments.totUnit);
            argumentsToRead.Add(dcArguments.totActualMode);
            argumentsToRead.Add(dcArguments.totTargetMode);
            argumentsToRead.Add(dcArguments.totFunction);
            argumentsToRead.Add(dcArguments.totMode);
            argumentsToRead.Add(dcArguments.totFailSafeMode);
            argumentsToRead.Add(dcArguments.totFailSafeValue);
            argumentsToRead.Add(dcArguments.totHighLimitAlarm);
            argumentsToRead.Add(dcArguments.totHighLimitWarning);
            argumentsToRead.Add(dcArguments.totLowLimitAlarm);
            argumentsToRead.Add(dcArguments.totLowLimitWarning);
            context.DeviceAccess.OnlineAccess.DeviceCommunication.ReadAsync(argumentsToRead, new ReadRequestCompleted((readResults, overallReadStatus) =>
            {
                if (overallReadStatus == RequestStatus.Success)
                {
                    List<ArgumentResult> internreadResults = new List<ArgumentResult>();

                    foreach (ArgumentResult item in readResults)
                    {
                        internreadResults.Add(item);
                    }
                    ReadRequestSucceeded(internreadResults.ToArray());
                }
                else
                {
                    ReturnReadFailure();
                }
            }), -1, null);
        }

        /// <summary>
        /// Reads the 14 AO arguments. aoPvScaleUnit is included because ReadAoSucceded takes the
        /// reported channel unit from it, not from a channel-unit table.
        /// </summary>
        private void ReadAnalogOutputData()
        {
            // Type cast argument data
            ProfibusBLDataAO dcArguments = (ProfibusBLDataAO)blData;
            // Create List to read argument from DC
            List<IArgument> argumentsToRead = new List<IArgument>();
            // Add all needed arguments of DC from blData to list
            argumentsToRead.Add(dcArguments.aoOutValue);
            argumentsToRead.Add(dcArguments.aoOutQuality);
            argumentsToRead.Add(dcArguments.aoOutStatus);
            argumentsToRead.Add(dcArguments.aoOutUnit);
            argumentsToRead.Add(dcArguments.aoActualMode);
            argumentsToRead.Add(dcArguments.aoTargetMode);
            argumentsToRead.Add(dcArguments.aoFailSafeMode);
            argumentsToRead.Add(dcArguments.aoFailSafeValue);
            argumentsToRead.Add(dcArguments.aoPvScaleMin);
            argumentsToRead.Add(dcArguments.aoPvScaleMax);
            argumentsToRead.Add(dcArguments.aoPvScaleUnit);
            argumentsToRead.Add(dcArguments.aoOutScaleMin);
            argumentsToRead.Add(dcArguments.aoOutScaleMax);
            argumentsToRead.Add(dcArguments.aoChannel);
            context.DeviceAccess.OnlineAccess.DeviceCommunication.ReadAsync(argumentsToRead, new ReadRequestCompleted((readResults, overallReadStatus) =>
            {
                if (overallReadStatus == RequestStatus.Success)
                {
                    List<ArgumentResult> internreadResults = new List<ArgumentResult>();

                    foreach (ArgumentResult item in readResults)
                    {
                        internreadResults.Add(item);
                    }
                    ReadRequestSucceeded(internreadResults.ToArray());
                }
                else
                {
                    ReturnReadFailure();
                }
            }), -1, null);
        }

        /// <summary>
        /// Starts an asynchronous read of the block selected by simulationType, and the result
        /// arrives through resultReadCallback. The callback is stored only after the busy check, and
        /// a rejected request gets its failure reported directly to its own callback. Int32.Parse throws if
        /// simulationType is not numeric text.
        /// </summary>
        public void ReadSimulationData(ReadSimulationDataResultCallback resultReadCallback)
        {
            // A read or a write is still in progress, so this request fails immediately and the
            // running one continues. The running operation still reports through its own callback.
            if (state != StateMachine.DoNothing)
            {
                resultReadCallback(false, null);
                return;
            }
            this.resultReadCallback = resultReadCallback;
            // Reading must be set before the request is sent, because ReadRequestSucceeded handles
            // full-read results only in this state.
            state = StateMachine.Reading;

            switch (Int32.Parse(blData.simulationType.Value))
            {
                case (0):
                    ReadAnalogInputData();
                    break;

                case (1):
                    ReadTotalizerData();
                    break;

                case (2):
                    ReadAnalogOutputData();
                    break;

                // An unknown type resets the state and reports false with null data through the
                // callback just stored. No request is sent.
                default:
                    ReturnReadFailure();
                    break;
            }
        }

        /// <summary>
        /// Second stage of a write. After the target mode has been written, it reads back only the
        /// block's actual mode so that ReadRequestSucceeded can compare it with
        /// targetModeToValidate. It relies on WriteSimulationValues having set the matching
        /// aiToWrite, totToWrite or aoToWrite field.
        /// </summary>
        private void ReReadTargetMode()
        {
            // ReReading is set first so the completion takes the validation branch of
            // ReadRequestSucceeded instead of the full-read branch.
            state = StateMachine.ReReading;

            // biltrary argument which should be initialized
            IArgument[] argumentsToRead = null;

            switch (Int32.Parse(blData.simulationType.Value))
            {
                case (0):
                    // Resolve the CommID for AI. Only the value aiActualMode will be read to verify that the writing process has succeded.
                    argumentsToRead = new IArgument[] { aiToWrite.aiActualMode };
                    break;

                case (1):
                    // Resolve the CommID for Tot. Only the value totActualMode will be read to verify that the writing process has succeded.
                    argumentsToRead = new IArgument[] { totToWrite.totActualMode };
                    break;

                case (2):
                    // Resolve the CommID for Ao. Only the value aoActualMode will be read to verify that the writing process has succeded.
                    argumentsToRead = new IArgument[] { aoToWrite.aoActualMode };
                    break;

                // For an unknown type argumentsToRead stays null. The write is reported as failed
                // here, and the null check below sends no request.
                default:
                    ReturnWriteFailure();
                    break;
            }

            // this action should be independent of analog in, totalizer and analog out
            if (argumentsToRead != null)
            {
                // This read is part of a write, so a failed request reports through
                // ReturnWriteFailure rather than through the read callback.
                context.DeviceAccess.OnlineAccess.DeviceCommunication.ReadAsync(argumentsToRead, new ReadRequestCompleted((readResults, overallReadStatus) =>
                {
                    if (overallReadStatus == RequestStatus.Success)
                    {
                        List<ArgumentResult> internreadResults = new List<ArgumentResult>();

                        foreach (ArgumentResult item in readResults)
                        {
                            internreadResults.Add(item);
                        }
                        ReadRequestSucceeded(internreadResults.ToArray());
                    }
                    else
                    {
                        ReturnWriteFailure();
                    }
                }), -1, null);
            }
        }

        /// <summary>
        /// Search needed value in the array of argumentResults and return the value as string. If no argument result with
        /// the given commID is found an exception is thrown.
        /// </summary>
        /// <param name="readValues"></param>
        /// <param name="commId"></param>
        /// <returns></returns>
        private string GetValueByCommId(ArgumentResult[] readValues, string commId)
        {
            // Linear search in which the first matching communication id wins. The result is the
            // value object's ToString() text, which the read paths later parse and the target mode
            // check compares against. For example, with results for ids A and B, asking for B
            // returns B's text.
            foreach (ArgumentResult argumentResult in readValues)
            {
                if (argumentResult.CommunicationId == commId)
                {
                    return argumentResult.Data.Value.ToString();
                }
            }
            // This path runs inside a read completion and invokes no result callback.
            throw new ArgumentException("CommunicationId " + commId + " not found!");
        }

        /// <summary>
        /// Writes each read result back into the matching blData argument's Value by communication
        /// id, so blData mirrors the device after a successful read. The order of the results does
        /// not matter. Each argument must be present, or GetValueByCommId throws and the arguments
        /// after it keep their old text.
        /// </summary>
        private void SynchronizeAiData(ArgumentResult[] readValues)
        {
            ProfibusBLDataAI dcArguments = ((ProfibusBLDataAI)blData);
            dcArguments.aiSimulationValue.Value = GetValueByCommId(readValues, dcArguments.aiSimulationValue.CommunicationId);
            dcArguments.aiSimulationQuality.Value = GetValueByCommId(readValues, dcArguments.aiSimulationQuality.CommunicationId);
            dcArguments.aiSimulationStatus.Value = GetValueByCommId(readValues, dcArguments.aiSimulationStatus.CommunicationId);
            dcArguments.aiSimulationEnabled.Value = GetValueByCommId(readValues, dcArguments.aiSimulationEnabled.CommunicationId);
            dcArguments.aiOut.Value = GetValueByCommId(readValues, dcArguments.aiOut.CommunicationId);
            dcArguments.aiQuality.Value = GetValueByCommId(readValues, dcArguments.aiQuality.CommunicationId);
            dcArguments.aiStatus.Value = GetValueByCommId(readValues, dcArguments.aiStatus.CommunicationId);
            dcArguments.aiUnit.Value = GetValueByCommId(readValues, dcArguments.aiUnit.CommunicationId);
            dcArguments.aiActualMode.Value = GetValueByCommId(readValues, dcArguments.aiActualMode.CommunicationId);
            dcArguments.aiTargetMode.Value = GetValueByCommId(readValues, dcArguments.aiTargetMode.CommunicationId);
            dcArguments.aiPvScaleMin.Value = GetValueByCommId(readValues, dcArguments.aiPvScaleMin.CommunicationId);
            dcArguments.aiPvScaleMax.Value = GetValueByCommId(readValues, dcArguments.aiPvScaleMax.CommunicationId);
            dcArguments.aiOutScaleMin.Value = GetValueByCommId(readValues, dcArguments.aiOutScaleMin.CommunicationId);
            dcArguments.aiOutScaleMax.Value = GetValueByCommId(readValues, dcArguments.aiOutScaleMax.CommunicationId);
            dcArguments.aiHighLimitAlarm.Value = GetValueByCommId(readValues, dcArguments.aiHighLimitAlarm.CommunicationId);
            dcArguments.aiHighLimitWarning.Value = GetValueByCommId(readValues, dcArguments.aiHighLimitWarning.CommunicationId);
            dcArguments.aiLowLimitAlarm.Value = GetValueByCommId(readValues, dcArguments.aiLowLimitAlarm.CommunicationId);
            dcArguments.aiLowLimitWarning.Value = GetValueByCommId(readValues, dcArguments.aiLowLimitWarning.CommunicationId);
            dcArguments.aiFailSafeMode.Value = GetValueByCommId(readValues, dcArguments.aiFailSafeMode.CommunicationId);
            dcArguments.aiFailSafeValue.Value = GetValueByCommId(readValues, dcArguments.aiFailSafeValue.CommunicationId);
            dcArguments.aiChannel.Value = GetValueByCommId(readValues, dcArguments.aiChannel.CommunicationId);
            for (int i = 0; i < dcArguments.aiChannelUnits.Length; i++)
            {
                dcArguments.aiChannelUnits[i].Value = GetValueByCommId(readValues, dcArguments.aiChannelUnits[i].CommunicationId);
            }
        }

        /// <summary>
        /// Turns the refreshed AI argument texts into a new ProfibusAISimulationData. Measured
        /// values go through Double.Parse and coded values through Int32.Parse, both using the
        /// current culture. Text that does not parse throws FormatException before the callback
        /// runs.
        /// </summary>
        private void ReadAiSucceded(ArgumentResult[] argumentsFromRequest)
        {
            //Create new ProfibusAISimulationData and fill it properly out of functionDataRead
            ProfibusAISimulationData blDataFromRequest = new ProfibusAISimulationData();
            ProfibusBLDataAI dcArgumentsFromRequest = (ProfibusBLDataAI)blData;

            // Must run before the parsing below, because the parsing reads the Value texts this
            // call refreshes, not the raw results.
            SynchronizeAiData(argumentsFromRequest);

            blDataFromRequest.simulationValue = Double.Parse(dcArgumentsFromRequest.aiSimulationValue.Value);
            blDataFromRequest.simulationQuality = Int32.Parse(dcArgumentsFromRequest.aiSimulationQuality.Value);
            blDataFromRequest.simulationStatus = Int32.Parse(dcArgumentsFromRequest.aiSimulationStatus.Value);
            blDataFromRequest.simulationEnabled = Int32.Parse(dcArgumentsFromRequest.aiSimulationEnabled.Value);
            blDataFromRequest.aiOut = Double.Parse(dcArgumentsFromRequest.aiOut.Value);
            blDataFromRequest.aiQuality = Int32.Parse(dcArgumentsFromRequest.aiQuality.Value);
            blDataFromRequest.aiStatus = Int32.Parse(dcArgumentsFromRequest.aiStatus.Value);
            blDataFromRequest.aiUnit = Int32.Parse(dcArgumentsFromRequest.aiUnit.Value);
            blDataFromRequest.actualMode = Int32.Parse(dcArgumentsFromRequest.aiActualMode.Value);
            blDataFromRequest.targetMode = Int32.Parse(dcArgumentsFromRequest.aiTargetMode.Value);
            blDataFromRequest.pvScaleMin = Double.Parse(dcArgumentsFromRequest.aiPvScaleMin.Value);
            blDataFromRequest.pvScaleMax = Double.Parse(dcArgumentsFromRequest.aiPvScaleMax.Value);
            blDataFromRequest.outScaleMin = Double.Parse(dcArgumentsFromRequest.aiOutScaleMin.Value);
            blDataFromRequest.outScaleMax = Double.Parse(dcArgumentsFromRequest.aiOutScaleMax.Value);
            blDataFromRequest.highLimitAlarm = Double.Parse(dcArgumentsFromRequest.aiHighLimitAlarm.Value);
            blDataFromRequest.highLimitWarning = Double.Parse(dcArgumentsFromRequest.aiHighLimitWarning.Value);
            blDataFromRequest.lowLimitAlarm = Double.Parse(dcArgumentsFromRequest.aiLowLimitAlarm.Value);
            blDataFromRequest.lowLimitWarning = Double.Parse(dcArgumentsFromRequest.aiLowLimitWarning.Value);
            blDataFromRequest.failSafeMode = Int32.Parse(dcArgumentsFromRequest.aiFailSafeMode.Value);
            blDataFromRequest.failSafeValue = Double.Parse(dcArgumentsFromRequest.aiFailSafeValue.Value);
            blDataFromRequest.channel = Int32.Parse(dcArgumentsFromRequest.aiChannel.Value);
            // The channel unit is found by position. ChannelUnitLookUp returns where the channel
            // number sits in aiChannel's value dictionary, and that position indexes
            // aiChannelUnits. For example, with dictionary values "1", "2", "3" and channel 2, the
            // index is 1, so aiChannelUnits[1] supplies channelUnit.
            int index = ChannelUnitLookUp(dcArgumentsFromRequest.aiChannel.ValuesDictionary, blDataFromRequest.channel);
            blDataFromRequest.channelUnit = Int32.Parse(dcArgumentsFromRequest.aiChannelUnits[index].Value);

            // State is reset before the callback so the callback itself can start another read or
            // write without being rejected as busy.
            state = StateMachine.DoNothing;
            resultReadCallback(true, blDataFromRequest);
        }

        /// <summary>
        /// Same copy-back as SynchronizeAiData, for the 14 totalizer arguments that
        /// ReadTotalizerData requests.
        /// </summary>
        private void SynchronizeTotData(ArgumentResult[] readValues)
        {
            ProfibusBLDataTOT dcArguments = ((ProfibusBLDataTOT)blData);
            dcArguments.totOutValue.Value = GetValueByCommId(readValues, dcArguments.totOutValue.CommunicationId);
            dcArguments.totQuality.Value = GetValueByCommId(readValues, dcArguments.totQuality.CommunicationId);
            dcArguments.totStatus.Value = GetValueByCommId(readValues, dcArguments.totStatus.CommunicationId);
            dcArguments.totUnit.Value = GetValueByCommId(readValues, dcArguments.totUnit.CommunicationId);
            dcArguments.totActualMode.Value = GetValueByCommId(readValues, dcArguments.totActualMode.CommunicationId);
            dcArguments.totTargetMode.Value = GetValueByCommId(readValues, dcArguments.totTargetMode.CommunicationId);
            dcArguments.totFunction.Value = GetValueByCommId(readValues, dcArguments.totFunction.CommunicationId);
            dcArguments.totMode.Value = GetValueByCommId(readValues, dcArguments.totMode.CommunicationId);
            dcArguments.totFailSafeMode.Value = GetValueByCommId(readValues, dcArguments.totFailSafeMode.CommunicationId);
            dcArguments.totFailSafeValue.Value = GetValueByCommId(readValues, dcArguments.totFailSafeValue.CommunicationId);
            dcArguments.totHighLimitAlarm.Value = GetValueByCommId(readValues, dcArguments.totHighLimitAlarm.CommunicationId);
            dcArguments.totHighLimitWarning.Value = GetValueByCommId(readValues, dcArguments.totHighLimitWarning.CommunicationId);
            dcArguments.totLowLimitAlarm.Value = GetValueByCommId(readValues, dcArguments.totLowLimitAlarm.CommunicationId);
            dcArguments.totLowLimitWarning.Value = GetValueByCommId(readValues, dcArguments.totLowLimitWarning.CommunicationId);
        }

        /// <summary>
        /// Builds ProfibusTOTSimulationData from the refreshed totalizer texts. Unlike AI, there is
        /// no channel or channel unit to resolve.
        /// </summary>
        private void ReadTotSucceded(ArgumentResult[] argumentsFromRequest)
        {
            //Create new ProfibusTOTSimulationData and fill it properly out of functionDataRead
            ProfibusTOTSimulationData blDataFromRequest = new ProfibusTOTSimulationData();
            ProfibusBLDataTOT dcArgumentsFromRequest = (ProfibusBLDataTOT)blData;

            SynchronizeTotData(argumentsFromRequest);

            blDataFromRequest.totOut = Double.Parse(dcArgumentsFromRequest.totOutValue.Value);
            blDataFromRequest.totQuality = Int32.Parse(dcArgumentsFromRequest.totQuality.Value);
            blDataFromRequest.totStatus = Int32.Parse(dcArgumentsFromRequest.totStatus.Value);
            blDataFromRequest.totUnit = Int32.Parse(dcArgumentsFromRequest.totUnit.Value);
            blDataFromRequest.actualMode = Int32.Parse(dcArgumentsFromRequest.totActualMode.Value);
            blDataFromRequest.targetMode = Int32.Parse(dcArgumentsFromRequest.totTargetMode.Value);
            blDataFromRequest.totalizerFunction = Int32.Parse(dcArgumentsFromRequest.totFunction.Value);
            blDataFromRequest.totalizerMode = Int32.Parse(dcArgumentsFromRequest.totMode.Value);
            blDataFromRequest.failSafeMode = Int32.Parse(dcArgumentsFromRequest.totFailSafeMode.Value);
            blDataFromRequest.failSafeValue = Double.Parse(dcArgumentsFromRequest.totFailSafeValue.Value);
            blDataFromRequest.highLimitAlarm = Double.Parse(dcArgumentsFromRequest.totHighLimitAlarm.Value);
            blDataFromRequest.highLimitWarning = Double.Parse(dcArgumentsFromRequest.totHighLimitWarning.Value);
            blDataFromRequest.lowLimitWarning = Double.Parse(dcArgumentsFromRequest.totLowLimitWarning.Value);
            blDataFromRequest.lowLimitAlarm = Double.Parse(dcArgumentsFromRequest.totLowLimitAlarm.Value);

            // Reset before calling back, for the same reason as in ReadAiSucceded.
            state = StateMachine.DoNothing;
            resultReadCallback(true, blDataFromRequest);
        }

        /// <summary>
        /// Same copy-back for the 14 AO arguments that ReadAnalogOutputData requests.
        /// </summary>
        private void SynchronizeAoData(ArgumentResult[] readValues)
        {
            ProfibusBLDataAO dcArguments = ((ProfibusBLDataAO)blData);
            dcArguments.aoOutValue.Value = GetValueByCommId(readValues, dcArguments.aoOutValue.CommunicationId);
            dcArguments.aoOutQuality.Value = GetValueByCommId(readValues, dcArguments.aoOutQuality.CommunicationId);
            dcArguments.aoOutStatus.Value = GetValueByCommId(readValues, dcArguments.aoOutStatus.CommunicationId);
            dcArguments.aoOutUnit.Value = GetValueByCommId(readValues, dcArguments.aoOutUnit.CommunicationId);
            dcArguments.aoActualMode.Value = GetValueByCommId(readValues, dcArguments.aoActualMode.CommunicationId);
            dcArguments.aoTargetMode.Value = GetValueByCommId(readValues, dcArguments.aoTargetMode.CommunicationId);
            dcArguments.aoFailSafeMode.Value = GetValueByCommId(readValues, dcArguments.aoFailSafeMode.CommunicationId);
            dcArguments.aoFailSafeValue.Value = GetValueByCommId(readValues, dcArguments.aoFailSafeValue.CommunicationId);
            dcArguments.aoPvScaleMin.Value = GetValueByCommId(readValues, dcArguments.aoPvScaleMin.CommunicationId);
            dcArguments.aoPvScaleMax.Value = GetValueByCommId(readValues, dcArguments.aoPvScaleMax.CommunicationId);
            dcArguments.aoPvScaleUnit.Value = GetValueByCommId(readValues, dcArguments.aoPvScaleUnit.CommunicationId);
            dcArguments.aoOutScaleMin.Value = GetValueByCommId(readValues, dcArguments.aoOutScaleMin.CommunicationId);
            dcArguments.aoOutScaleMax.Value = GetValueByCommId(readValues, dcArguments.aoOutScaleMax.CommunicationId);
            dcArguments.aoChannel.Value = GetValueByCommId(readValues, dcArguments.aoChannel.CommunicationId);
        }

        /// <summary>
        /// Builds ProfibusAOSimulationData from the refreshed AO texts, parsing them the same way
        /// as the AI path.
        /// </summary>
        private void ReadAoSucceded(ArgumentResult[] argumentsFromRequest)
        {
            //Create new ProfibusAOSimulationData and fill it properly out of functionDataRead
            ProfibusAOSimulationData blDataFromRequest = new ProfibusAOSimulationData();
            ProfibusBLDataAO dcArgumentsFromRequest = (ProfibusBLDataAO)blData;

            SynchronizeAoData(argumentsFromRequest);

            blDataFromRequest.aoOut = Double.Parse(dcArgumentsFromRequest.aoOutValue.Value);
            blDataFromRequest.aoQuality = Int32.Parse(dcArgumentsFromRequest.aoOutQuality.Value);
            blDataFromRequest.aoStatus = Int32.Parse(dcArgumentsFromRequest.aoOutStatus.Value);
            blDataFromRequest.aoUnit = Int32.Parse(dcArgumentsFromRequest.aoOutUnit.Value);
            blDataFromRequest.actualMode = Int32.Parse(dcArgumentsFromRequest.aoActualMode.Value);
            blDataFromRequest.targetMode = Int32.Parse(dcArgumentsFromRequest.aoTargetMode.Value);
            blDataFromRequest.failSafeMode = Int32.Parse(dcArgumentsFromRequest.aoFailSafeMode.Value);
            blDataFromRequest.failSafeValue = Double.Parse(dcArgumentsFromRequest.aoFailSafeValue.Value);
            blDataFromRequest.pvScaleMin = Double.Parse(dcArgumentsFromRequest.aoPvScaleMin.Value);
            blDataFromRequest.pvScaleMax = Double.Parse(dcArgumentsFromRequest.aoPvScaleMax.Value);
            blDataFromRequest.outScaleMin = Double.Parse(dcArgumentsFromRequest.aoOutScaleMin.Value);
            blDataFromRequest.outScaleMax = Double.Parse(dcArgumentsFromRequest.aoOutScaleMax.Value);
            blDataFromRequest.channel = Int32.Parse(dcArgumentsFromRequest.aoChannel.Value);
            // For AO the channel unit comes straight from the aoPvScaleUnit text; no table lookup
            // is done.
            blDataFromRequest.channelUnit = Int32.Parse(dcArgumentsFromRequest.aoPvScaleUnit.Value);

            state = StateMachine.DoNothing;
            // Reset before calling back, so the callback may start a new request.
            resultReadCallback(true, blDataFromRequest);
        }

        /// <summary>
        /// Shared completion handler for full reads and for the actual-mode re-read of a write; the
        /// state decides which. The two checks are separate ifs. Every Reading path that returns
        /// normally leaves state at DoNothing, so the ReReading branch does not also run for the
        /// same results.
        /// </summary>
        private void ReadRequestSucceeded(ArgumentResult[] argumentsFromRequest)
        {
            if (state == StateMachine.Reading)
            {
                // simulationType is parsed again from blData rather than remembered from the
                // request.
                int simulationype = Int32.Parse(blData.simulationType.Value);

                switch (simulationype)
                {
                    case 0:
                        ReadAiSucceded(argumentsFromRequest);
                        break;

                    case 1:
                        ReadTotSucceded(argumentsFromRequest);
                        break;

                    case 2:
                        ReadAoSucceded(argumentsFromRequest);
                        break;

                    default:
                        ReturnReadFailure();
                        break;
                }
            }

            // Reached from ReReadTargetMode, where the result holds only the actual-mode argument,
            // so GetValueByCommId finds it directly.
            if (state == StateMachine.ReReading)
            {
                switch (Int32.Parse(blData.simulationType.Value))
                {
                    case (0):
                        // The comparison is on strings: targetModeToValidate is turned into text
                        // with ToString() and compared against the mode text read back from the
                        // device. A match continues to step 2, anything else ends the write as failed.
                        if (targetModeToValidate.ToString() == GetValueByCommId(argumentsFromRequest, aiToWrite.aiActualMode.CommunicationId))
                        {
                            WriteSimulationValuesStep2();
                        }
                        else
                        {
                            ReturnWriteFailure();
                        }
                        break;

                    case (1):
                        // Same check for the totalizer, against totActualMode.
                        if (targetModeToValidate.ToString() == GetValueByCommId(argumentsFromRequest, totToWrite.totActualMode.CommunicationId))
                        {
                            WriteSimulationValuesStep2();
                        }
                        else
                        {
                            ReturnWriteFailure();
                        }
                        break;

                    case (2):
                        // Same check for the AO block, against aoActualMode.
                        if (targetModeToValidate.ToString() == GetValueByCommId(argumentsFromRequest, aoToWrite.aoActualMode.CommunicationId))
                        {
                            WriteSimulationValuesStep2();
                        }
                        else
                        {
                            ReturnWriteFailure();
                        }
                        break;

                    default:
                        ReturnReadFailure();
                        break;
                }
            }
        }

        /// <summary>
        /// Ends a read as failed. The state goes back to DoNothing first, so the callback may start
        /// a new request. The callback then receives false with a default-constructed data object
        /// of the block's type for types 0 to 2, and null otherwise.
        /// </summary>
        private void ReturnReadFailure()
        {
            state = StateMachine.DoNothing;
            int simulationtype = Int32.Parse(blData.simulationType.Value);
            switch (simulationtype)
            {
                case 0:
                    ProfibusAISimulationData blDataFromRequestAi = new ProfibusAISimulationData();
                    //Undefined AI line state
                    resultReadCallback(false, blDataFromRequestAi);
                    break;

                case 1:
                    ProfibusTOTSimulationData blDataFromRequestTot = new ProfibusTOTSimulationData();
                    //Undefined Tot line state
                    resultReadCallback(false, blDataFromRequestTot);
                    break;

                case 2:
                    ProfibusAOSimulationData blDataFromRequestAo = new ProfibusAOSimulationData();
                    //Undefined AO line state
                    resultReadCallback(false, blDataFromRequestAo);
                    break;

                default:
                    //Undefined simulation type (2000m sensor, or other sensors out of the ordinary That indicates a gross error in the software)
                    resultReadCallback(false, null);
                    break;
            }
        }

        /// <summary>
        /// Find the index in channelUnitList where the value of the delivered value object equals the value that is passed in
        /// for comparison. You can get the Value from the ValueDictionary object through the argument object.
        /// </summary>
        /// <param name="valueList">The list with the mapping of the channel and unit values.</param>
        /// <param name="channel">The value to look for. This value should be an Integer because it is convertet from a string.</param>
        private int ChannelUnitLookUp(IDictionary<string, KeyValuePair<string, string>> valueList, int channel)
        {
            // Define local index for the channelUnitList for the right unit
            int localIndex = 0;

            // The position counts entries in the dictionary's enumeration order and is used as an
            // index into aiChannelUnits, so both must list channels in the same order. Only the
            // inner pair's Value text is compared; the keys are ignored. Example: with values "10"
            // and "20", channel 20 gives 1.
            foreach (KeyValuePair<string, KeyValuePair<string, string>> pair in valueList)
            {
                int isInt;
                // A non-integer value in any entry before the match throws, even if a later entry
                // would have matched.
                if (int.TryParse(pair.Value.Value, out isInt))
                {
                    if (isInt == channel)
                    {
                        return localIndex;
                    }
                    else
                    {
                        localIndex++;
                    }
                }
                else
                {
                    throw new System.Exception("Simulation -> ProfibusBL: ChannelUnitList contains in the Value column a non integer value: " + pair.Value);
                }
            }
            // When no entry matches, this throws instead of returning a position, so
            // ReadAiSucceded never indexes aiChannelUnits with an invalid position.
            throw new System.Exception("Simulation -> ProfibusBL: ChannelUnitList does not contain the Value: " + channel);
        }

        /// <summary>
        /// First write stage. It sends only the block's target mode argument, whose Value text
        /// WriteSimulationValues has already set to the requested mode. The simulation values are
        /// held back until the device has confirmed the mode in ReReadTargetMode.
        /// </summary>
        private void WriteSimulationValuesStep1()
        {
            // Arbitary argument which should be initialized
            IArgument[] argumentsToWrite = null;

            // WritingStep1 must be set before the write completes, because OnWriteRequestSucceded
            // starts the re-read only in this state.
            state = StateMachine.WritingStep1;

            switch (Int32.Parse(blData.simulationType.Value))
            {
                case (0):
                    ProfibusBLDataAI dcArgumentsAI = ((ProfibusBLDataAI)blData);
                    // Resolve targetModeCommID of AI
                    argumentsToWrite = new IArgument[] { dcArgumentsAI.aiTargetMode };
                    break;

                case (1):
                    ProfibusBLDataTOT dcArgumentsTot = ((ProfibusBLDataTOT)blData);
                    // Resolve targetModeCommID of Tot
                    argumentsToWrite = new IArgument[] { dcArgumentsTot.totTargetMode };
                    break;

                case (2):
                    ProfibusBLDataAO dcArgumentsAo = ((ProfibusBLDataAO)blData);
                    // Resolve targetModeCommID of AO
                    argumentsToWrite = new IArgument[] { dcArgumentsAo.aoTargetMode };
                    break;

                default:
                    ReturnWriteFailure();
                    break;
            }

            if (argumentsToWrite != null)
            {
                // Success continues through OnWriteRequestSucceded to ReReadTargetMode. Any other
                // status ends the write as failed.
                context.DeviceAccess.OnlineAccess.DeviceCommunication.WriteAsync(argumentsToWrite, new WriteRequestCompleted((writeResults, writeStatus) =>
                {
                    if (writeStatus == RequestStatus.Success)
                    {
                        OnWriteRequestSucceded();
                    }
                    else
                    {
                        ReturnWriteFailure();
                    }
                }), null);
            }
        }

        /// <summary>
        /// Final write stage, reached after the read-back actual mode equalled the requested target
        /// mode. The requested mode, still held as text in the target mode argument, decides what
        /// is written or whether the write ends here without another request.
        /// </summary>
        private void WriteSimulationValuesStep2()
        {
            // Arbitary argument which should be initialized
            IArgument[] argumentsToWrite = null;
            // Set before the request so OnWriteRequestSucceded finishes the write when it
            // completes. The branches that finish immediately reset it right away.
            state = StateMachine.WritingStep2;

            switch (Int32.Parse(blData.simulationType.Value))
            {
                case (0):
                    // AI branch by requested mode. 8 writes the four simulation arguments. 16 also
                    // writes aiOut, aiQuality and aiStatus, seven arguments in all. 128 writes
                    // nothing and reports success at once. Any other value, for example 4, fails
                    // the write.
                    if (Int32.Parse(aiToWrite.aiTargetMode.Value) == targetModeAutomatic)
                    {
                        argumentsToWrite = new IArgument[] { aiToWrite.aiSimulationValue, aiToWrite.aiSimulationQuality, aiToWrite.aiSimulationStatus, aiToWrite.aiSimulationEnabled };
                    }
                    else if (Int32.Parse(aiToWrite.aiTargetMode.Value) == targetModeManual)
                    {
                        argumentsToWrite = new IArgument[] { aiToWrite.aiSimulationValue, aiToWrite.aiSimulationQuality, aiToWrite.aiSimulationStatus, aiToWrite.aiSimulationEnabled, aiToWrite.aiOut, aiToWrite.aiQuality, aiToWrite.aiStatus };
                    }
                    else if (Int32.Parse(aiToWrite.aiTargetMode.Value) == targetModeOutOfService)
                    {
                        state = StateMachine.DoNothing;
                        resultWriteCallback(true);
                    }
                    else
                    {
                        ReturnWriteFailure();
                    }
                    break;

                case (1):
                    // For the totalizer, 8 and 128 both finish successfully with no further write.
                    // Only 16 writes the output value, quality and status.
                    if (Int32.Parse(totToWrite.totTargetMode.Value) == targetModeAutomatic)
                    {
                        state = StateMachine.DoNothing;
                        resultWriteCallback(true);
                    }
                    else if (Int32.Parse(totToWrite.totTargetMode.Value) == targetModeManual)
                    {
                        argumentsToWrite = new IArgument[] { totToWrite.totOutValue, totToWrite.totQuality, totToWrite.totStatus };
                    }
                    else if (Int32.Parse(totToWrite.totTargetMode.Value) == targetModeOutOfService)
                    {
                        state = StateMachine.DoNothing;
                        resultWriteCallback(true);
                    }
                    else
                    {
                        ReturnWriteFailure();
                    }
                    break;

                case (2):
                    // The AO block follows the same rule as the totalizer: only the manual mode 16
                    // writes the output value, quality and status.
                    if (Int32.Parse(aoToWrite.aoTargetMode.Value) == targetModeAutomatic)
                    {
                        state = StateMachine.DoNothing;
                        resultWriteCallback(true);
                    }
                    else if (Int32.Parse(aoToWrite.aoTargetMode.Value) == targetModeManual)
                    {
                        argumentsToWrite = new IArgument[] { aoToWrite.aoOutValue, aoToWrite.aoOutQuality, aoToWrite.aoOutStatus };
                    }
                    else if (Int32.Parse(aoToWrite.aoTargetMode.Value) == targetModeOutOfService)
                    {
                        state = StateMachine.DoNothing;
                        resultWriteCallback(true);
                    }
                    else
                    {
                        ReturnWriteFailure();
                    }
                    break;

                default:
                    ReturnReadFailure();
                    break;
            }

            // argumentsToWrite stays null when a branch above has already reported success or
            // failure, so no second request and no second callback follow.
            if (argumentsToWrite != null)
            {
                // Success reaches OnWriteRequestSucceded in WritingStep2, which resets the state
                // and reports true.
                context.DeviceAccess.OnlineAccess.DeviceCommunication.WriteAsync(argumentsToWrite, new WriteRequestCompleted((writeResults, writeStatus) =>
                {
                    if (writeStatus == RequestStatus.Success)
                    {
                        OnWriteRequestSucceded();
                    }
                    else
                    {
                        ReturnWriteFailure();
                    }
                }), null);
            }
        }

        /// <summary>
        /// Initiates the writing of the simulation values for the currently connected simulator. The new valuesare
        /// transmitted in the simulationValues argument. Upon completion the callback interface delegate is invoked
        /// with the success status of the write operation passed as parameter.
        /// </summary>
        /// <param name="simulationValues">the ProfibusSimulationValues containing the new values</param>
        /// <param name="resultWriteCallback">the callback for transmission of the write result</param>
        public void WriteSimulationValues(ProfibusSimulationValues simulationValues, WriteSimulationValuesResultCallback resultWriteCallback)
        {
            // A busy instance rejects the request through the callback passed in, and the running
            // operation keeps its state and its callback.
            if (state != StateMachine.DoNothing)
            {
                resultWriteCallback(false);
                return;
            }
            this.resultWriteCallback = resultWriteCallback;

            // Each branch fills the block's argument texts from simulationValues before anything
            // is sent. blData therefore carries the requested values from here on, even if the
            // write later fails, until a read overwrites them. targetModeToValidate keeps the
            // requested mode as an int for the later comparison.
            switch (Int32.Parse(blData.simulationType.Value))
            {
                case (0):
                    aiToWrite = (ProfibusBLDataAI)blData;
                    targetModeToValidate = simulationValues.targetMode;
                    // This text is both what Step1 writes and what Step2 parses to choose its
                    // branch; for example, targetMode 16 becomes "16".
                    aiToWrite.aiTargetMode.Value = simulationValues.targetMode.ToString();
                    // All simulation and fbout fields are set here, but Step2 sends only those
                    // that the requested mode calls for.
                    aiToWrite.aiSimulationValue.Value = simulationValues.simulationValue.ToString();
                    aiToWrite.aiSimulationQuality.Value = simulationValues.simulationQuality.ToString();
                    aiToWrite.aiSimulationStatus.Value = simulationValues.simulationStatus.ToString();
                    aiToWrite.aiSimulationEnabled.Value = simulationValues.simulationEnabled.ToString();
                    aiToWrite.aiOut.Value = simulationValues.fboutValue.ToString();
                    aiToWrite.aiQuality.Value = simulationValues.fboutQuality.ToString();
                    aiToWrite.aiStatus.Value = simulationValues.fboutStatus.ToString();
                    // State is still DoNothing at this point; Step1 switches it to WritingStep1
                    // before sending.
                    WriteSimulationValuesStep1();
                    break;

                case (1):
                    // The totalizer takes only the mode and the fbout value, quality and status.
                    // The simulation fields of simulationValues are not used.
                    totToWrite = (ProfibusBLDataTOT)blData;
                    targetModeToValidate = simulationValues.targetMode;
                    totToWrite.totTargetMode.Value = simulationValues.targetMode.ToString();
                    totToWrite.totOutValue.Value = simulationValues.fboutValue.ToString();
                    totToWrite.totQuality.Value = simulationValues.fboutQuality.ToString();
                    totToWrite.totStatus.Value = simulationValues.fboutStatus.ToString();
                    WriteSimulationValuesStep1();
                    break;

                case (2):
                    // The AO block uses the same subset of simulationValues as the totalizer.
                    aoToWrite = (ProfibusBLDataAO)blData;
                    targetModeToValidate = simulationValues.targetMode;
                    aoToWrite.aoTargetMode.Value = simulationValues.targetMode.ToString();
                    aoToWrite.aoOutValue.Value = simulationValues.fboutValue.ToString();
                    aoToWrite.aoOutQuality.Value = simulationValues.fboutQuality.ToString();
                    aoToWrite.aoOutStatus.Value = simulationValues.fboutStatus.ToString();
                    WriteSimulationValuesStep1();
                    break;
            }
        }

        /// <summary>
        /// Routes a successful write by stage. After the mode write it starts the re-read, and
        /// after the value write it finishes with true. In any other state the completion is
        /// ignored.
        /// </summary>
        private void OnWriteRequestSucceded()
        {
            switch (state)
            {
                case (StateMachine.WritingStep1):
                    ReReadTargetMode();
                    break;

                case (StateMachine.WritingStep2):
                    state = StateMachine.DoNothing;
                    resultWriteCallback(true);
                    break;

                default:
                    break;
            }
        }

        private void OnWriteRequestFailed()
        {
            // Reports a failed write the same way as ReturnWriteFailure.
            ReturnWriteFailure();
        }

        /// <summary>
        /// Ends a write as failed, using the callback stored by the last accepted
        /// WriteSimulationValues call. The state is reset before the callback so the callback can
        /// start a new request right away.
        /// </summary>
        public void ReturnWriteFailure()
        {
            state = StateMachine.DoNothing;
            resultWriteCallback(false);
        }
    }
}
