using System;

namespace HMI.Core.Infrastructure.Enumerations
{
    /// <summary>
    /// Type of communication format to understand the device e.g Byte
    /// </summary>
    [Serializable]
    public enum CommunicationFormat
    {
        /// <summary>
        /// Unknown is the default value and the one that ArgumentBase sets.
        /// </summary>
        Unknown,
        Nibble,
        UInt8,
        UInt16,
        UInt32
    }
}
