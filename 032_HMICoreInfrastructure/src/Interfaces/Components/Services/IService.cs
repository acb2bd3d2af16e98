using HMI.Core.Infrastructure.Interfaces.Components.Services.Endpoints;
using System;

namespace HMI.Core.Infrastructure.Interfaces.Components.Services
{
    /// <summary>
    /// Represents a service which provides tasks.
    /// Abstracts time associated with the task.
    /// </summary>
    /// <remarks>
    /// A service is a plug-in that provides services to the core. It
    /// might provide a physical service (such as a device driver) or an
    /// abstract service, such as a connection to a file or a web service.
    /// Services may have dependency as well on other services,
    /// which are identified using ConnectionPointDescription, which are then passed
    /// when service is initialized.
    /// e.g. A Hart protocol service which is registered to provide Hart protocol
    /// relies on another service registered to provide low level driver for physical
    /// port whether it is COM, USB or FTDI etc..
    /// </remarks>
    public interface IService : IPlugin
    {
        /// <summary>
        /// Gets service id.
        /// </summary>
        string Id { get; }

        /// <summary>
        /// Gets service status.
        /// </summary>
        ServiceStatus Status { get; }

        /// <summary>
        /// Pause service
        /// </summary>
        /// <returns>True if the method succeeds, else False.</returns>
        bool Pause();

        /// <summary>
        /// Resume service
        /// </summary>
        /// <returns>True if the method succeeds, else False.</returns>
        bool Resume();

        /// <summary>
        /// Waits for service to change the status to supplied one.
        /// </summary>
        /// <param name="status">Expected server status.</param>
        /// <param name="timeout">Wait timeout.</param>
        /// <returns>True if the method succeeds, else False.</returns>
        bool WaitForStatus(ServiceStatus status, TimeSpan timeout);

        /// <summary>
        /// Registers observer with the service.
        /// Observers are notified when certain events happen.
        /// </summary>
        /// <typeparam name="T">Observer type.</typeparam>
        /// <param name="observer">Observer to register.</param>
        /// <returns>True if the method succeeds, else False.</returns>
        bool RegisterObserver<T>(T observer) where T : class, IServiceObserver;

        /// <summary>
        /// Removes observer to from service.
        /// </summary>
        /// <typeparam name="T">Observer type.</typeparam>
        /// <param name="observer">Observer to remove.</param>
        /// <returns>True if the method succeeds, else False.</returns>
        bool RemoveObserver<T>(T observer) where T : class, IServiceObserver;

        /// <summary>
        /// Aquires endpoint for the service.
        /// </summary>
        /// <typeparam name="T">Endpoint type.</typeparam>
        /// <param name="endpoint">Retreived endpoint on success.</param>
        /// <returns>True if the method succeeds, else False.</returns>
        bool AquireEndpoint<T>(out T endpoint) where T : IServiceEndpoint;

        /// <summary>
        /// Releases service endpoint.
        /// </summary>
        /// <typeparam name="T">Endpoint type.</typeparam>
        void ReleaseEndpoint<T>() where T : IServiceEndpoint;


        /// <summary>
        /// Whether service has data queued for writing but not written yet/
        /// </summary>
        bool HasUnwrittenData { get; }


        /// <summary>
        /// Writes any data stored in the queue but not written yet to device (if possible),
        /// or saves it to file (if supported).
        /// </summary>
        void SaveUnwrittenData();


        /// <summary>
        /// Discards any data stored in the queue but not written yet
        /// </summary>
        /// <param name="allowNotifications">Allow notifications if queue is emptied?</param>
        void DiscardUnwrittenData(bool allowNotifications);
    }
}
