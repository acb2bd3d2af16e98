namespace ConversionPlugin.Contract
{
    /// <summary>
    /// The conversion table of a contract; its arguments are given by the bus-specific table
    /// (IHartTable).
    /// </summary>
    public interface ITable
    {
    }
}
