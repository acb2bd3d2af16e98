namespace Components.Contract
{
    /// <summary>
    /// A unit with its translated text that converts values into another unit.
    /// </summary>
    public interface IExtendedMeasurementUnit : IMeasurementUnit
    {
        string Text { get; }

        double ConvertValue(double value, IExtendedMeasurementUnit destinationUnit);
    }
}
