using System;

namespace HMI.Core.Infrastructure.Enumerations
{
    /// <summary>
    /// Represents the bus types to communicate with field instruments.
    /// </summary>
    [Serializable]
    public enum BusType
    {
        /// <summary>
        /// Generic device communication class.
        /// </summary>
        GDC,
        /// <summary>
        /// Highway Addressable Remote Transducer.
        /// </summary>
        HART,
        /// <summary>
        /// Process Field Bus.
        /// </summary>
        Profibus,
        /// <summary>
        /// Foundation FieldBus.
        /// </summary>
        FoundationFieldbus
    }
}
