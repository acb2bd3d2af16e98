namespace HMI.Controls.WPF.Containers.ParametersControl.Interfaces
{
    /// <summary>
    /// Optional lower and upper limits for a parameter; MinRange or MaxRange only counts when the
    /// matching Has flag is true.
    /// </summary>
    public interface IParamRange
    {
        /// <summary>
        /// Takes an untyped value, so each implementation decides how to convert it before
        /// comparing it with the limits.
        /// </summary>
        bool IsInRange(object o);

        /// <summary>
        /// Gets a value indicating whether this instance has min value.
        /// </summary>
        /// <value><c>true</c> if this instance has min value; otherwise, <c>false</c>.</value>
        bool HasMinValue { get; }
        /// <summary>
        /// Gets a value indicating whether this instance has max value.
        /// </summary>
        /// <value><c>true</c> if this instance has max value; otherwise, <c>false</c>.</value>
        bool HasMaxValue { get; }
        /// <summary>
        /// Gets the minimum range.
        /// </summary>
        /// <value>The minimum range.</value>
        object MinRange { get; }
        /// <summary>
        /// Gets the maximum range.
        /// </summary>
        /// <value>The maximum range.</value>
        object MaxRange { get; }

    }
}
