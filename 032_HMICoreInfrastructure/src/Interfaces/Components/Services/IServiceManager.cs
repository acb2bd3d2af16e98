using System.Collections.Generic;

namespace HMI.Core.Infrastructure.Interfaces.Components.Services
{
    /// <summary>
    /// Central registry through which services are looked up, registered and removed.
    /// </summary>
    public interface IServiceManager
    {
        /// <summary>
        /// Gets all services.
        /// </summary>
        IEnumerable<IService> GetServices();

        /// <summary>
        /// Gets service with the given ID.
        /// </summary>
        /// <param name="id">Service identifier.</param>
        /// <returns>Service with the given of ID.</returns>
        IService GetService(string id);

        /// <summary>
        /// Looks a service up by its type instead of its id.
        /// </summary>
        TService GetService<TService>() where TService : IService;


        /// <summary>
        /// Registers service.
        /// </summary>
        /// <param name="service">Service to register.</param>
        bool RegisterService(IService service);

        /// <summary>
        /// Unregisters service.
        /// </summary>
        /// <param name="service">Service to unregister.</param>
        bool UnregisterService(IService service);

        /// <summary>
        /// Resets the service manager's state.
        /// </summary>
        void Reset();
    }
}
