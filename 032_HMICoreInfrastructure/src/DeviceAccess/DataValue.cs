namespace HMI.Core.Infrastructure.DeviceAccess
{
    using System;
    using HMI.Core.Infrastructure.Enumerations;

    /// <summary>
    /// Represents the data value.
    /// </summary>
    [Serializable]
    public class DataValue
    {
        /// <summary>
        /// Represents the data value.
        /// </summary>
        /// <param name="value">Data value.</param>
        public DataValue(object value)
        {
            this.Value = value;
            // Both constructors set 1, so an unscaled value is multiplied or divided by 1 and
            // stays the same.
            this.ScalingFactor = 1;
        }

        /// <summary>
        /// Represents the data value.
        /// </summary>
        /// <param name="value">Data value.</param>
        /// <param name="format">Value Format.</param>
        /// <param name="arraySize">ArraySize.</param>
        public DataValue(object value, ValueFormat format, int arraySize)
        {
            this.Value = value;
            this.Format = format;
            // Format and ArraySize keep their defaults, Unknown and 0, when the one-argument
            // constructor is used.
            this.ArraySize = arraySize;
            this.ScalingFactor = 1;
        }

        /// <summary>
        /// Gets the actual data Value.
        /// </summary>
        public object Value { get; set; }

        /// <summary>
        /// Gets the data type.
        /// </summary>
        public ArgumentDataType Type { get; set; }

        /// <summary>
        /// Gets the format of the data value.
        /// </summary>
        public ValueFormat Format { get; set; }

        /// <summary>
        /// Gets the arraySize.
        /// </summary>
        public int ArraySize { get; set; }

        /// <summary>
        /// Gets the scaling factor.
        /// </summary>
        public double ScalingFactor { get; set; }

        /// <summary>
        /// Gets or sets the unit of the argument e.g A.
        /// </summary>
        public object Unit { get; set; }
    }
}
