namespace NE107.Contract
{
    /// <summary>
    /// NE107 status contract of a HART device.
    /// </summary>
    public interface IHARTNE107Contract : INE107Contract
    {
    }
}
