namespace HMI.Core.Infrastructure.Enumerations
{
    using System;

    /// <summary>
    /// Value format enumeration.
    /// </summary>
    [Serializable]
    public enum ValueFormat
    {
        /// <summary>
        /// Unknown.
        /// </summary>
        Unknown,

        /// <summary>
        /// Int.
        /// </summary>
        Int,

        /// <summary>
        /// String.
        /// </summary>
        String,

        /// <summary>
        /// Hexadecimal.
        /// </summary>
        HexString
    };
}
