using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents an application context
    /// </summary>
    public interface IContext
    {
        /// <summary>
        /// Gets data arguments
        /// </summary>
        IArgument[] Arguments { get; }

        /// <summary>
        /// Gets or sets the interface for contract to provide resources like text tables
        /// </summary>
        IHmiContract HmiContract { get; set; }

        /// <summary>
        /// Gets the device enviornment
        /// </summary>
        IEnvironment Environment { get; }

        /// <summary>
        /// Gets the device access interface
        /// </summary>
        IDeviceAccess DeviceAccess { get; }

        /// <summary>
        /// Gets data model text
        /// </summary>
        ITextTable TextTable { get; }

        /// <summary>
        /// Gets the host running on
        /// </summary>
        HostType RunningHost { get; }

        /// <summary>
        /// Gets the supported bus for HMI communication
        /// </summary>
        BusType CommunicationBus { get; }

        /// <summary>
        /// Gets or sets navigation.
        /// </summary>
        INavigation Navigation { get; set; }
    }
}
