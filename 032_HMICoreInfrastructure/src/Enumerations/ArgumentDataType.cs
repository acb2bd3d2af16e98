using System;

namespace HMI.Core.Infrastructure.Enumerations
{
    /// <summary>
    /// Represents the data model types.
    /// </summary>
    [Serializable]
    public enum ArgumentDataType
    {
        /// <summary>
        /// Represents the unspecified argument data type.
        /// </summary>
        Unspecified,

        /// <summary> 
        /// Represents the enumartative argument data type. 
        /// </summary>
        Enumerator,

        /// <summary> 
        /// Represents the scalar type argument data type. 
        /// </summary>
        Scalar,

        /// <summary> 
        /// Represents the array type argument data type. 
        /// </summary>
        Array,

        /// <summary>
        /// Represents a group (record) argument data type whose members are numbered from 1.
        /// </summary>
        object2
    }
}
