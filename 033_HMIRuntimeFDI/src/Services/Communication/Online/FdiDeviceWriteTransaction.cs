/*
 * Writes a batch of host arguments to the FDI device model on a worker thread, then reports
 * per-argument success through an optional callback. Each argument is locked, written and unlocked
 * in turn, and its write results are appended to one flat list. NumberOfSpecificers on each
 * argument records how many entries it added, so FinishTransaction can walk the list in slices.
 * Scalars produce one write specifier and arrays one per element. Exceptions raised while locking,
 * converting, writing or unlocking become failure results.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using Fdi.DataTypes;
using Fdi.DeviceAccess;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using Fdi;
using DataValue = Fdi.DataTypes.DataValue;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    /// <summary>
    /// Class that describes a write FDI transaction - non-blocking
    /// </summary>
    class FdiDeviceWriteTransaction : FdiDeviceTransaction
    {
        /// <summary>
        /// Status code reported when the node could not be locked
        /// </summary>
        private static readonly StatusCode LockFailedStatus = unchecked((StatusCode)0x80290000);

        /// <summary>
        /// Status code reported when the node could not be written
        /// </summary>
        private static readonly StatusCode WriteFailedStatus = unchecked((StatusCode)0x803B0000);

        /// <summary>
        /// Status code reported when the node could not be unlocked
        /// </summary>
        private static readonly StatusCode UnlockFailedStatus = unchecked((StatusCode)0x80010000);

        /// <summary>
        /// Results of the write operations
        /// </summary>
        private FdiList<WriteResult> _writeResults = new FdiList<WriteResult>();

        /// <summary>
        /// Constructor for FDI write transaction
        /// </summary>
        /// <param name="arguments">Arguments to write</param>
        /// <param name="fdiDeviceAccess">FDI device access</param>
        /// <param name="operationCompletedCallback">Callback to execute after write operation is fully completed with failure or success</param>
        /// <param name="useOffline">Flag to use offline or online elements for transaction</param>
        public FdiDeviceWriteTransaction(IEnumerable<IArgument> arguments, IDeviceAccess fdiDeviceAccess, WriteRequestCompleted operationCompletedCallback, bool useOffline)
            : base(arguments, fdiDeviceAccess, useOffline)
        {
            // May be null, because the offline write path passes none; FinishTransaction invokes
            // it only when it is set.
            OperationCompletedCallback = operationCompletedCallback;
        }

        /// <summary>
        /// Write completion handler in case of success
        /// </summary>
        public WriteRequestCompleted OperationCompletedCallback { get; private set; }

        /// <summary>
        /// Starts the transaction
        /// </summary>
        protected override void ContinueTransaction()
        {
            // Returns at once, because the writes are queued on the thread pool inside WriteData.
            WriteData();
        }

        /// <summary>
        /// Executes the FDI write operation(s) based on the number of specifiers
        /// The code is offloaded from the UI thread
        /// </summary>
        private void WriteData()
        {
            // Task.Run keeps the blocking Begin/End device calls off the calling thread.
            // FinishTransaction, and with it the callback, runs on the pool thread.
            Task.Run(() =>
            {
                // Without device access or a device model, nothing is written and _writeResults
                // becomes null. FinishTransaction reads that as a communication error for every
                // argument.
                if (FdiDeviceAccess != null && FdiDeviceAccess.DeviceModel != null)
                {
                    Stopwatch opTimer = Stopwatch.StartNew();
                    Core.Logger.Debug(String.Format("{0}.{1}(): begin", typeof(FdiDeviceWriteTransaction).Name, "WriteData"));

                    foreach (TransactionArgument transactionArgument in TransactionArguments)
                    {
                        // Results are appended in argument order. For example, scalar A followed
                        // by a 3-element array B gives [A, B0, B1, B2].
                        _writeResults.AddRange(WriteArgumentData(transactionArgument));
                    }

                    opTimer.Stop();
                    Core.Logger.Debug(String.Format("{0}.{1}(): end in {2}ms", typeof(FdiDeviceWriteTransaction).Name, "WriteData", opTimer.ElapsedMilliseconds));
                }
                else
                {
                    _writeResults = null;
                }

                FinishTransaction();
            });
        }

        /// <summary>
        /// Execute the completion actions in case the write operation finished - success or failure
        /// </summary>
        protected override void FinishTransaction()
        {
            // comError is set only in the null-results case. Otherwise the overall status is
            // Success even when some arguments failed, so callers must check each ArgumentResult.
            bool comError = false;
            var argumentResults = new List<ArgumentResult>();

            // Create argument results
            if (_writeResults == null)
            {
                comError = true;
                // Create argument results indicating a generic communication error
                foreach (TransactionArgument transArg in TransactionArguments)
                {
                    // No per-node results exist here, so every argument gets the same generic
                    // failure text.
                    var argRes = new ArgumentResult(transArg.Identifier.CommunicationId, null, false, "Device communication error");
                    argumentResults.Add(argRes);
                }
            }
            else
            {
                // Marks where the current argument's slice starts in _writeResults. In the [A, B0,
                // B1, B2] example, A reads index 0 and B reads indexes 1 to 3.
                int startIndex = 0;
                foreach (TransactionArgument transArg in TransactionArguments)
                {
                    // depending on the number of specifiers the resulted operation can have different statuses
                    bool argWriteSuccessful = ProcessWriteDataResult(transArg, startIndex);
                    // Must advance by the same count WriteArgumentData recorded, or later
                    // arguments would read another argument's results.
                    startIndex += transArg.NumberOfSpecificers;

                    ArgumentResult argRes = new ArgumentResult(transArg.Identifier.CommunicationId, null, argWriteSuccessful, transArg.Identifier.Label);
                    argumentResults.Add(argRes);
                }
            }

            // Execute completion handler
            OperationCompletedCallback?.Invoke(argumentResults, comError ? RequestStatus.Failure : RequestStatus.Success);

            // Runs after the callback in both branches.
            NotifyTransactionFinished();
        }

        /// <summary>
        /// Method that processes the data writing result
        /// </summary>
        /// <param name="crtTransactionArg">The argument that is being written</param>
        /// <param name="startIndex">Index in the answer where the start is for this argument</param>
        /// <returns>Returns flag indicating if write was success for this argument</returns>
        private bool ProcessWriteDataResult(TransactionArgument crtTransactionArg, int startIndex)
        {
            // An argument succeeds only when every result in its slice has a good status, and the
            // first bad one stops the scan. An argument with zero specifiers yields true because
            // the loop never runs.
            bool successResult = true;

            for (int i = 0; i < crtTransactionArg.NumberOfSpecificers; i++)
            {
                if (!FdiDataConverter.StatusCodeOk(_writeResults[i + startIndex].ResultCode))
                {
                    successResult = false;
                    break;
                }
            }

            return successResult;
        }

        /// <summary>
        /// Method to execute write data operation for a given transaction argument
        /// This methods performs first a lock operation on the node, followed by a unlock operation
        /// </summary>
        /// <param name="transactionArgument"></param>
        /// <returns></returns>
        private FdiList<WriteResult> WriteArgumentData(TransactionArgument transactionArgument)
        {
            FdiList<WriteResult> retList;
            // The lock and unlock target the argument's whole node, even for arrays whose elements
            // are written at 'id/index' addresses.
            NodeSpecifier nodeSpecifier = new NodeSpecifier(this.ParameterSetPrefix + transactionArgument.Identifier.CommunicationId, UseOnline);

            try
            {
                // Calling End right after Begin makes each step blocking on this worker thread. If
                // the lock fails, nothing is written or unlocked, and a single LockFailedStatus
                // result is returned.
                this.FdiDeviceAccess.AccessControl.EndInitLock(this.FdiDeviceAccess.AccessControl.BeginInitLock(nodeSpecifier, null, null, null));
            }
            catch (Exception innEx)
            {
                Core.Logger.Error(String.Format("Could not lock FDI node argument with {0}\nException: {1}\n", transactionArgument.ToDebugString(), innEx.Message));
                retList = new FdiList<WriteResult>(new WriteResult(LockFailedStatus, new InnerErrorInfo(new LocalizedText(innEx.Message, "en-US"))));
                return retList;
            }

            try
            {
                // CreateWriteDataSpecifier runs inside this try, so a value that cannot be
                // converted ends here as a WriteFailedStatus result instead of escaping the task.
                retList = this.FdiDeviceAccess.DeviceModel.EndWrite(this.FdiDeviceAccess.DeviceModel.BeginWrite(this.CreateWriteDataSpecifier(transactionArgument), true, null, null));
                // Only the first result code is logged, even for arrays.
                Core.Logger.Debug(String.Format("\tWrote FDI node argument with {0} => resultCode: {1}", transactionArgument.ToDebugString(), retList?[0].ResultCode));
            }
            catch (Exception innEx)
            {
                Core.Logger.Error(String.Format("Could not write FDI node for argument with {0}\nException: {1}\n", transactionArgument.ToDebugString(), innEx.Message));
                retList = new FdiList<WriteResult>(new WriteResult(WriteFailedStatus, new InnerErrorInfo(new LocalizedText(innEx.Message, "en-US"))));
                // The single failure result replaces the whole result list. The slice size must
                // therefore drop to 1 to keep FinishTransaction's index arithmetic aligned.
                transactionArgument.NumberOfSpecificers = 1;
            }

            try
            {
                // Unlock is attempted whether or not the write succeeded.
                this.FdiDeviceAccess.AccessControl.EndExitLock(this.FdiDeviceAccess.AccessControl.BeginExitLock(nodeSpecifier, null, null));
            }
            catch (Exception innEx)
            {
                Core.Logger.Error(String.Format("Cound not unlock FDI node for argument with {0}\nException: {1}\n", transactionArgument.ToDebugString(), innEx.Message));
                // An unlock failure replaces the write results, so the argument is reported as
                // failed even if its write succeeded.
                retList = new FdiList<WriteResult>(new WriteResult(UnlockFailedStatus, new InnerErrorInfo(new LocalizedText(innEx.Message, "en-US"))));
                transactionArgument.NumberOfSpecificers = 1;
            }
            
            return retList;
        }

        /// <summary>
        /// Method to create a write data specifier
        /// </summary>
        /// <param name="transactionArgument"></param>
        /// <returns></returns>
        private FdiList<WriteSpecifier> CreateWriteDataSpecifier(TransactionArgument transactionArgument)
        {
            FdiList<WriteSpecifier> retList = new FdiList<WriteSpecifier>();
            var nodeSpecifier = new NodeSpecifier(ParameterSetPrefix + transactionArgument.Identifier.CommunicationId, UseOnline);
            FdiList<WriteSpecifier> writeSpecifiers = new FdiList<WriteSpecifier>();

            // The argument is treated as an array when its declared type is Array or when a
            // positive ArraySize is set.
            if (transactionArgument.Identifier.Data.Type == Core.Infrastructure.Enumerations.ArgumentDataType.Array || (transactionArgument.Identifier.Data.ArraySize > 0))
            {
                writeSpecifiers.AddRange(this.CreateWriteDataSpecifierForArray(transactionArgument));
            }
            else
            {
                // A scalar becomes one specifier addressed at the node itself.
                writeSpecifiers.Add(new WriteSpecifier(nodeSpecifier, this.CreateDataValue(transactionArgument)));
            }

            // Records how many results this argument's write will produce. For example, an
            // ArraySize of 4 gives 4 and a scalar gives 1.
            transactionArgument.NumberOfSpecificers = writeSpecifiers.Count;
            retList.AddRange(writeSpecifiers);

            return retList;
        }

        /// <summary>
        /// Method to create the data value sent to FDI write method
        /// </summary>
        /// <param name="transactionArgument"></param>
        /// <returns></returns>
        private DataValue CreateDataValue(TransactionArgument transactionArgument)
        {
            DataValue retDataValue = null;
            // The argument value must be a string or null, or this cast throws. The case is chosen
            // by FdiDataType, not by the host argument's data type.
            string valueOfArg = (string)transactionArgument.Identifier.Data.Value;
            DataType argumentType = transactionArgument.FdiDataType;

            switch (argumentType)
            {
                case DataType.Boolean:
                    {
                        // Booleans never throw. Text that is not 'true' or 'false' in any casing
                        // becomes false, so 'True' gives true and 'yes' gives false.
                        var retval = new BooleanValue(Boolean.TryParse(valueOfArg, out bool bvalue) && bvalue);
                        retDataValue = retval;
                        break;
                    }
                case DataType.Byte:
                    try
                    {
                        var retval = new ByteValue(Byte.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        // Each numeric case wraps any parse failure, such as a null value, '300'
                        // for a Byte or a bad format, in an ArgumentException naming the argument.
                        // WriteArgumentData turns that into a WriteFailedStatus result.
                        throw new ArgumentException("The value cannot be parsed to a Byte for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.DateTime:
                    try
                    {
                        var retval = new DateTimeValue(DateTime.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a DateTime for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.Double:
                    try
                    {
                        // Parsing uses the current culture, unlike Argument.ValueAsDouble, which
                        // reads commas as decimal points under en-US.
                        var retval = new DoubleValue(double.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a Double for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.Float:
                    try
                    {
                        var retval = new FloatValue(float.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a Float for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.Int32:
                    try
                    {
                        var retval = new IntValue(int.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a Int for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.LocalizedText:
                    {
                        // Localized text is always tagged en-US.
                        var retval = new LocalizedTextValue(new LocalizedText(valueOfArg, "en-US"));
                        retDataValue = retval;
                        break;
                    }
                case DataType.Int64:
                    try
                    {
                        var retval = new LongValue(long.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a Long for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.SByte:
                    try
                    {
                        var retval = new SByteValue(sbyte.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a SByte for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.Int16:
                    try
                    {
                        var retval = new ShortValue(short.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a Short for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.String:
                    {
                        // Strings are passed through without parsing.
                        var retval = new StringValue(valueOfArg);
                        retDataValue = retval;
                        break;
                    }
                case DataType.TimeSpan:
                    try
                    {
                        var retval = new TimeSpanValue(TimeSpan.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a TimeSpan for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.UInt32:
                    try
                    {
                        var retval = new UIntValue(uint.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a UInt for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.UInt64:
                    try
                    {
                        var retval = new ULongValue(ulong.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a ULong for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                case DataType.UInt16:
                    try
                    {
                        var retval = new UShortValue(ushort.Parse(valueOfArg));
                        retDataValue = retval;
                    }
                    catch (Exception)
                    {
                        throw new ArgumentException("The value cannot be parsed to a UShort for the argument " + transactionArgument.Identifier.Name);
                    }

                    break;
                default:
                    // Any other FdiDataType throws. Like a parse failure, it surfaces as a
                    // WriteFailedStatus result.
                    throw new ArgumentException("The argument has a data type which is not known " + transactionArgument.Identifier.Data.Type);
            }

            return retDataValue;
        }

        /// <summary>
        /// Creates a WriteSpecifier for each value in the IArgument of type Array
        /// </summary>
        /// <param name="transactionArgument"></param>
        /// <returns></returns>
        private IEnumerable<WriteSpecifier> CreateWriteDataSpecifierForArray(TransactionArgument transactionArgument, string onlyDifferencesToValue = null)
        {
            FdiList<WriteSpecifier> retList = new FdiList<WriteSpecifier>();
            // Holds the full element values converted from the argument.
            DataValue[] array = FdiDataConverter.ConvertArrayForWrite(transactionArgument.Identifier, null);
            // The baseline is used only when onlyDifferencesToValue is given. The caller in this
            // class passes none, so every element is written.
            DataValue[] arrayDif = onlyDifferencesToValue == null ? null : FdiDataConverter.ConvertArrayForWrite(transactionArgument.Identifier, onlyDifferencesToValue);

            // List of IArguments is converted as an array of DataValue
            // Changed values are the ones indicated compared to the optional parameter
            if (array != null)
            {
                // Iterates over ArraySize elements, so the converted arrays must hold at least
                // that many.
                for (int i = 0; i < transactionArgument.Identifier.Data.ArraySize; i++)
                {
                    // Elements are compared by their ToString text. For example, values [1,2,3]
                    // against a baseline of [1,5,3] write only index 1.
                    if (arrayDif == null || array[i].Value.ToString() != arrayDif[i].Value.ToString())
                    {
                        // Each element is addressed as the node path plus '/' and its index, for
                        // example 'id/1'.
                        var nodeSpecifier = new NodeSpecifier(ParameterSetPrefix + transactionArgument.Identifier.CommunicationId + "/" + i.ToString(), UseOnline);
                        retList.Add(new WriteSpecifier(nodeSpecifier, array[i]));
                    }
                }
            }

            // A null conversion yields an empty list, which gives the argument zero specifiers.
            return retList;
        }
    }
}
