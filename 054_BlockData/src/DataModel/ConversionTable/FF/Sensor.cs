namespace BlockData.DataModel.ConversionTable.FF
{
    /// <summary>
    /// One row of the conversion table.
    /// </summary>
    public class Sensor
    {
        public double MeasuredDistance { get; set; }

        public double LinearizedDistance { get; set; }
    }
}
