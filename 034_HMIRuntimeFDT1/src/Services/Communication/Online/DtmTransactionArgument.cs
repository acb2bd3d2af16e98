using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    /// <summary>
    /// One argument of a transaction: what to ask the device for (its communication id and, for a
    /// write, the value taken when the transaction was made) and the answer once it came.
    /// </summary>
    public class DtmTransactionArgument
    {
        public DtmTransactionArgument(IArgument argument)
        {
            Identifier = new ArgumentIdentifier(argument);
        }

        public ArgumentIdentifier Identifier { get; private set; }

        public ArgumentResult Result { get; set; }
    }

    /// <summary>
    /// Queues transactions on the device; each runs when the one before it has finished.
    /// </summary>
    public interface IDtmDeviceTransactionsHandler
    {
        void CreateReadTransaction(System.Collections.Generic.IList<DtmTransactionArgument> transactionArguments, ReadRequestCompleted readOperationCompletedCallback);
        void CreateWriteTransaction(System.Collections.Generic.IList<DtmTransactionArgument> transactionArguments, WriteRequestCompleted operationCompletedCallback);
    }

    /// <summary>
    /// Told by a transaction when it has finished, successfully or not.
    /// </summary>
    public interface IDtmDeviceTransactionStatusObserver
    {
        void TransactionCompleted(bool success);
    }
}
