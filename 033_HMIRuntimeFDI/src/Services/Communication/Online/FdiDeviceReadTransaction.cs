/*
 * Reads a batch of arguments from the device with a single FDI read on a background task. Each
 * argument expands into a run of read specifiers in one flat list: its values (one per element, or
 * a single scalar) followed by scaling factor, unit and label. NumberOfSpecificers records the
 * length of each run, so FinishTransaction can walk the flat result list at matching offsets. The
 * results are written back into each argument's identifier and reported to the callback as
 * ArgumentResults with Success or Failure, and then the transaction is marked finished.
 */
using Fdi.DataTypes;
using Fdi.DeviceAccess;
using Fdi;
using HMI.Core;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    internal class FdiDeviceReadTransaction : FdiDeviceTransaction
    {
        private FdiList<Fdi.DeviceAccess.ReadResult> _readResults;
        private uint _maxAge;

        public HMI.Core.Infrastructure.DeviceAccess.ReadRequestCompleted OperationCompletedCallback { get; private set; }

        public FdiDeviceReadTransaction(IEnumerable<IArgument> arguments, 
            Fdi.DeviceAccess.IDeviceAccess fdiDeviceAccess, HMI.Core.Infrastructure.DeviceAccess.ReadRequestCompleted operationCompletedCallback,
            int maxAge, bool useOffline) : 
            base(arguments, fdiDeviceAccess, useOffline)
        {
            OperationCompletedCallback = operationCompletedCallback;
            // Negative ages are clamped before the unsigned cast; for example, -5 becomes 0 and
            // 1000 stays 1000.
            _maxAge = (uint) (maxAge > 0 ? maxAge : 0);
        }

        protected override void ContinueTransaction()
        {
            ReadData();
        }

        protected override void FinishTransaction()
        {
            // A null result means either no device model or a failed read.
            var hasError = _readResults == null;
            IList<ArgumentResult> resultArguments = new List<ArgumentResult>();
            
            if (!hasError)
            {
                try
                {
                    var index = 0;
                    // The offset advances by each argument's run length. Example: a scalar uses 4
                    // entries and an array of size 3 uses 6, so the first argument starts at 0 and
                    // the second at 4; a third argument would start at 10.
                    for (var i = 0; i < TransactionArguments.Count; i++)
                    {
                        var startIndex = index;
                        ProcessReadDataResult(TransactionArguments[i], index);
                        index = index + TransactionArguments[i].NumberOfSpecificers;
                        // The reported status comes from the first entry of the argument's run,
                        // which is its first value entry, not from the scaling, unit or label
                        // reads.
                        ArgumentResult readResult = new ArgumentResult(TransactionArguments[i].Identifier.CommunicationId,
                              TransactionArguments[i].Identifier.Data,
                              FdiDataConverter.StatusCodeOk(_readResults[startIndex].StatusCode),
                              TransactionArguments[i].Identifier.Label,
                              _readResults[startIndex].InnerErrorInfo?.ErrorText?.Text);
                        resultArguments.Add(readResult);
                    }
                }
                catch (Exception)
                {
                    // Any exception while processing results, such as an offset past the end of
                    // the list, switches the whole batch to the failure report.
                    hasError = true;
                }
            }
            // After a failed read, or results that cannot be processed, every argument is reported
            // as failed with a communication error status.
            if (hasError)
            {
                // Throws away results that were built before a failure, so a partly processed
                // batch is never reported.
                resultArguments.Clear();
                foreach (var identifier in TransactionArguments)
                {
                    // Only the communication id is kept; the fixed text is placed in the label
                    // position and the status is false.
                    ArgumentResult readResult = new ArgumentResult(identifier.Identifier.CommunicationId, null, false, "Device communication error", null);
                    resultArguments.Add(readResult);
                }
            }
            try
            {
                // The finally block makes sure the handler is notified even if the callback
                // throws.
                OperationCompletedCallback?.Invoke(resultArguments, hasError ? RequestStatus.Failure : RequestStatus.Success);
            }
            finally
            {
                NotifyTransactionFinished();
            }
        }

        private void ReadData()
        {
            System.Threading.Tasks.Task.Run(() =>
            {
                try
                {
                    // If the device model is missing, _readResults stays null for a fresh
                    // transaction, and every argument is then reported as failed.
                    if (FdiDeviceAccess != null && FdiDeviceAccess.DeviceModel != null)
                    {
                        var sw = System.Diagnostics.Stopwatch.StartNew();
                        HMI.Core.Logger.Debug(String.Format("{0}.{1}(): begin", typeof(FdiDeviceReadTransaction).Name, nameof(ReadData)));
                        var readSpecifiers = CreateReadDataIdentifiers();
                        // The values read are only as fresh as the clamped _maxAge allows.
                        _readResults = FdiDeviceAccess.DeviceModel.EndRead(
                            FdiDeviceAccess.DeviceModel.BeginRead(readSpecifiers, true /*no meaning in fdi*/, _maxAge));
                        sw.Stop();
                        HMI.Core.Logger.Debug(String.Format("{0}.{1}(): end in {2}ms", typeof(FdiDeviceReadTransaction).Name, nameof(ReadData), sw.ElapsedMilliseconds));
                    }
                }
                catch (Exception)
                {
                    _readResults = null;
                }
                // Runs outside the try, so every read attempt ends in exactly one
                // FinishTransaction.
                FinishTransaction();
            });
        }

        /// <summary>
        /// The order of specifiers built here must match the order in which ProcessReadDataResult
        /// consumes results, or values would land on the wrong arguments.
        /// </summary>
        private FdiList<ReadSpecifier> CreateReadDataIdentifiers()
        {
            const string fdiSeparator = @"/";
            var readSpecifiers = new FdiList<ReadSpecifier>();
            foreach (var transactionArgument in TransactionArguments)
            {
                // Each node path is the parameter set prefix followed by the argument's
                // communication id.
                NodeSpecifier nodeSpecifier = new NodeSpecifier(ParameterSetPrefix + transactionArgument.Identifier.CommunicationId, UseOnline);
                FdiList<ReadSpecifier> subSpecifers = new FdiList<ReadSpecifier>();
                var dataType = transactionArgument.Identifier.Data.Type;

                if (dataType == ArgumentDataType.object2)
                {
                    for (int i = 0; i < transactionArgument.Identifier.Data.ArraySize; i++)
                    {
                        // Example: with ArraySize 3 the element paths end in /1, /2 and /3.
                        var subNodeSpecifier = new NodeSpecifier(nodeSpecifier.NodePath + fdiSeparator + (i+1) /*FDI starts region maps with 1*/, UseOnline);
                        subSpecifers.Add(new ReadSpecifier(subNodeSpecifier, AttributeType.Value));
                    }
                    subSpecifers.Add(new ReadSpecifier(nodeSpecifier, AttributeType.ScalingFactor));
                    subSpecifers.Add(new ReadSpecifier(nodeSpecifier, AttributeType.Unit));
                    subSpecifers.Add(new ReadSpecifier(nodeSpecifier, AttributeType.Label));
                }
                else if (transactionArgument.Identifier.Data.ArraySize > 0)
                {
                    for (int i = 0; i < transactionArgument.Identifier.Data.ArraySize; i++)
                    {
                        // Unlike the object2 case, array elements are numbered from 0; with size 3
                        // the paths end in /0, /1 and /2.
                        NodeSpecifier arrayNodeSpecifier = new NodeSpecifier(nodeSpecifier.NodePath + fdiSeparator + i, UseOnline);
                        subSpecifers.Add(new ReadSpecifier(arrayNodeSpecifier, AttributeType.Value));
                    }
                    subSpecifers.Add(new ReadSpecifier(nodeSpecifier, AttributeType.ScalingFactor));
                    subSpecifers.Add(new ReadSpecifier(nodeSpecifier, AttributeType.Unit));
                    subSpecifers.Add(new ReadSpecifier(nodeSpecifier, AttributeType.Label));
                }
                else
                {
                    subSpecifers.Add(new ReadSpecifier(nodeSpecifier, AttributeType.Value));
                    subSpecifers.Add(new ReadSpecifier(nodeSpecifier, AttributeType.ScalingFactor));
                    subSpecifers.Add(new ReadSpecifier(nodeSpecifier, AttributeType.Unit));
                    subSpecifers.Add(new ReadSpecifier(nodeSpecifier, AttributeType.Label));
                }
                transactionArgument.NumberOfSpecificers = subSpecifers.Count;// set the number of element that this specifier has in the flat list
                // Appending each run in turn keeps all of an argument's entries next to each other
                // in the flat list.
                readSpecifiers.AddRange(subSpecifers);
            }
            return readSpecifiers;
        }

        /// <summary>
        /// startIndex is a copy, so the increments here only walk this argument's run; the caller
        /// advances its own offset by NumberOfSpecificers.
        /// </summary>
        private void ProcessReadDataResult(FdiDeviceTransaction.TransactionArgument transactionArgument, int startIndex)
        {
            var dataType = transactionArgument.Identifier.Data.Type;

            if (dataType == ArgumentDataType.object2)
            { // group
                List<object> readResults = new List<object>();
                for (var i = 0; i < transactionArgument.Identifier.Data.ArraySize; i++)
                {
                    readResults.Add(FdiDataConverter.ExtractValue<object>(_readResults[startIndex++]));
                }
                // All element values are collected into one array before conversion;
                // ConvertFromRead runs only after Value is set.
                transactionArgument.Identifier.Data.Value = readResults.ToArray();
                FdiDataConverter.ConvertFromRead(transactionArgument.Identifier);
                // Scaling factor, unit and label are taken in the same order in which they were
                // appended to the specifier list.
                transactionArgument.Identifier.Data.ScalingFactor = FdiDataConverter.ExtractValueAsStruct<double>(_readResults[startIndex++]);
                transactionArgument.Identifier.Data.Unit = FdiDataConverter.ExtractValue<EUInfo>(_readResults[startIndex++]);
                transactionArgument.Identifier.Label = FdiDataConverter.ExtractValueAsString(_readResults[startIndex++]);
            }
            else if (transactionArgument.Identifier.Data.ArraySize > 0)
            { // region
                List<object> readResults = new List<object>();
                for (var i = 0; i < transactionArgument.Identifier.Data.ArraySize; i++)
                {
                    readResults.Add(FdiDataConverter.ExtractValue<object>(_readResults[startIndex++]));
                }
                transactionArgument.Identifier.Data.Value = readResults.ToArray();
                FdiDataConverter.ConvertFromRead(transactionArgument.Identifier);
                transactionArgument.Identifier.Data.ScalingFactor = FdiDataConverter.ExtractValueAsStruct<double>(_readResults[startIndex++]);
                transactionArgument.Identifier.Data.Unit = FdiDataConverter.ExtractValue<EUInfo>(_readResults[startIndex++]);
                transactionArgument.Identifier.Label = FdiDataConverter.ExtractValueAsString(_readResults[startIndex++]);
            }
            else
            { // normal read
                var readResult = _readResults[startIndex++];
                // If the read status is bad or no value came back, the identifier keeps whatever
                // value it held before.
                if (FdiDataConverter.StatusCodeOk(readResult.StatusCode) && readResult.Value != null)
                {
                    transactionArgument.Identifier.Data.Value = readResult.Value.Value;
                    FdiDataConverter.ConvertFromRead(transactionArgument.Identifier);                   
                }

                Core.Logger.Debug($"\tRead FDI node argument with {transactionArgument.ToDebugString()} => resultCode: {readResult.StatusCode}");

                // The metadata entries are consumed even when the value read failed, so the
                // offsets stay aligned with the run.
                transactionArgument.Identifier.Data.ScalingFactor = FdiDataConverter.ExtractValueAsStruct<double>(_readResults[startIndex++]);
                transactionArgument.Identifier.Data.Unit = FdiDataConverter.ExtractValue<EUInfo>(_readResults[startIndex++]);
                transactionArgument.Identifier.Label = FdiDataConverter.ExtractValueAsString(_readResults[startIndex++]);
            }
        }
    }



}
