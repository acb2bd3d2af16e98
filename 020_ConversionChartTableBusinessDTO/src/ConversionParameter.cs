namespace ConversionChartTable.Business.DTO
{
    /// <summary>
    /// Plain data holder with no validation; both properties default to zero.
    /// </summary>
    public class ConversionParameter
    {
        public double Length { get; set; }
        public double Conversion { get; set; }
    }
}
