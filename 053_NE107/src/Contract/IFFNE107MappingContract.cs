namespace NE107.Contract
{
    /// <summary>
    /// NE107 mapping contract of a Foundation Fieldbus device.
    /// </summary>
    public interface IFFNE107MappingContract : INE107MappingContract
    {
    }
}
