namespace HMI.Core.Infrastructure.Interfaces.Components.Services
{
    /// <summary>
    /// Serves as the base interface for all service observers.
    /// </summary>
    public interface IServiceObserver
    {
        /// <summary>
        /// Called when the a communication session between a service client and device has just started.
        /// <seealso cref="OnCommunicationEnded"/>
        /// </summary>
        void OnCommunicationStarted();

        /// <summary>
        /// Called when communication session has ended.
        /// <seealso cref="OnCommunicationStarted"/>
        /// </summary>
        void OnCommunicationEnded();


        /// <summary>
        /// Invoked when the number of legal staged transactions changed due to an addition or a deletion.
        /// </summary>
        void OnStagedTransactionsChanged(int transactionsCount, bool transactionsWritten);
    }
}
