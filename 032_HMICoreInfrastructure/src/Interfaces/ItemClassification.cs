namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Item Classification Enumeration.
    /// </summary>
    [System.Flags]
    public enum ItemClassification
    {
        /// <summary>
        /// None.
        /// </summary>
        NONE                          = 0x0,

        /// <summary>
        /// Measurements.
        /// </summary>
        MEASUREMENT                   = 0x1,

        /// <summary>
        /// DeviceIdentification.
        /// </summary>
        DEVICE_IDENTIFICATION         = 0x2,

        /// <summary>
        /// Plugins.
        /// </summary>
        PLUGIN                        = 0x4,

        /// <summary>
        /// UI Plugins.
        /// </summary>
        UI_PLUGIN                     = 0x8,

        /// <summary>
        /// Read only.
        /// </summary>
        Cannot_Write                  = 0x10,

        /// <summary>
        /// NE107.
        /// </summary>
        NE107                         = 0x100,

        /// <summary>
        /// NE107 Mapping.
        /// </summary>
        NE107_MAPPING                 = 0x200,

        /// <summary>
        /// NE107 Group.
        /// </summary>
        NE107_GROUP                   = 0x400,

        /// <summary>
        /// Simulation.
        /// </summary>
        SIMULATION                    = 0x0800,

        /// <summary>
        /// Output.
        /// </summary>
        OUTPUT                        = 0x1000,
      
        /// <summary>
        /// Pulse Output.
        /// </summary>
        PULSE_OUTPUT                  = 0x2000,
      
        /// <summary>
        /// Totalizer Output.
        /// </summary>
        TOTALIZER                     = 0x4000,                

        /// <summary>
        /// Service Snapshot.
        /// </summary>
        SERVICE_SNAPSHOT              = 0x8000,

        /// <summary>
        /// Configuration.
        /// </summary>
        CONFIGURATION_ROOT_MENU       = 0x10000,

        /// <summary>
        /// Measurements.
        /// </summary>
        MEASUREMENT_ROOT_MENU         = 0x20000,

        /// <summary>
        /// IO.
        /// </summary>
        IO_ROOT_MENU                  = 0x40000,

        /// <summary>
        /// Status.
        /// </summary>
        STATUS_ROOT_MENU              = 0x80000,

        /// <summary>
        /// Device Identification.
        /// </summary>
        DEVICE_IDENTIFICATION_ROOT_MENU = 0x100000,

        /// <summary>
        /// Diagnostics.
        /// </summary>
        DIAGNOSTICS_ROOT_MENU          = 0x200000,

        /// <summary>
        /// Root Menu.
        /// </summary>
        ROOT_MENU                     = 0x400000,
    }
}
