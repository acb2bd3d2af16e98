using System;

namespace HMI.Core.Infrastructure.Enumerations
{
    /// <summary>
    /// Represents the running host for the HMI Framework.
    /// </summary>
    [Serializable]
    public enum HostType
    {
        /// <summary>
        /// Field Device Tool version 1 based host.
        /// </summary>
        FDT1,

        /// <summary>
        /// Field Device Tool version 2 based host.
        /// </summary>
        FDT2,

        /// <summary>
        /// Field Device Integration based host.
        /// </summary>
        FDI,

        /// <summary>
        /// Mobile.
        /// </summary>
        Mobile,

        /// <summary>
        /// A host process of its own, apart from the device tool.
        /// </summary>
        Process,
    }
}
