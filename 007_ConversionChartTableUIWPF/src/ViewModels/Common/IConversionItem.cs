namespace ConversionChartTable.ViewModel.Common.Interfaces
{
    /// <summary>
    /// One row of a conversion table: a sensor value (Unit) and the value it is converted to;
    /// either may be empty.
    /// </summary>
    public interface IConversionItem
    {
        double? Unit { get; set; }

        double? ConvertedValue { get; set; }
    }
}
