namespace NE107.Contract
{
    /// <summary>
    /// NE107 status contract of a Foundation Fieldbus device.
    /// </summary>
    public interface IFFNE107Contract : INE107Contract
    {
    }
}
