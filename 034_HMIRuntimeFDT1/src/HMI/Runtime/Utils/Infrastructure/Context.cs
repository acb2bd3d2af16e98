using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using System;
using System.Linq;

namespace HMI.Runtime.Utils.Infrastructure
{
    /// <summary>
    /// Context class represent the interface between the DTM and the host
    /// </summary>
    public class Context : MarshalByRefObject, IContext
    {
        /// <summary>
        /// Constructor of the Context
        /// </summary>
        /// <param name="arguments"></param>
        /// <param name="environment"></param>
        /// <param name="deviceAccess"></param>
        /// <param name="textTable"></param>
        /// <param name="hostType"></param>
        /// <param name="deviceCommBus"></param>
        public Context(IArgument[] arguments, IEnvironment environment, IDeviceAccess deviceAccess, ITextTable textTable, HostType hostType, BusType deviceCommBus)
        {
            // Arguments are stored as passed, not copied, so the host and the plugin see the same
            // array and any later change to an element is visible to both sides.
            Arguments = arguments;
            Environment = environment;
            DeviceAccess = deviceAccess;
            TextTable = textTable;
            RunningHost = hostType;
            // CommunicationBus is only meaningful in online mode; offline callers still receive
            // whatever value the loader passed in.
            CommunicationBus = deviceCommBus;
        }

        //Give the code the infinite lifetime
        public override object InitializeLifetimeService()
        {
            // A null lease keeps this remoted object alive for as long as the process runs;
            // without it the remoting lease would expire and calls from the plugin process would
            // fail after idle time.
            return null;
        }

        /// <summary>
        /// Property to get/set the arguments for the plugin
        /// </summary>
        public IArgument[] Arguments { get; internal set; }

        /// <summary>
        /// Property to get/set hmiContract where can be stored required interfaces for successful setup and comunication timeouts
        /// </summary>
        public IHmiContract HmiContract { get; set; }

        /// <summary>
        /// Property to get/set environment in which plugin is running
        /// </summary>
        public IEnvironment Environment { get; internal set; }     

        /// <summary>
        /// Property to get/set text table
        /// </summary>
        public ITextTable TextTable { get; internal set; }

        /// <summary>
        /// Property to get/set device access interface
        /// </summary>
        public IDeviceAccess DeviceAccess { get; internal set; }

        /// <summary>
        /// Property to get/set navigation object to communicate from plugin to any other part of the system
        /// </summary>
        public INavigation Navigation { get; set; }

        /// <summary>
        /// Property to get the type of the Host in which the plugin isrunning
        /// </summary>
        public HostType RunningHost { get; internal set; }

        /// <summary>
        /// Property to get the bus type of the device for which the plugin is loaded
        /// This property is valid field only in Online operation mode
        /// </summary>
        public BusType CommunicationBus { get; internal set; }

        
    }
}
