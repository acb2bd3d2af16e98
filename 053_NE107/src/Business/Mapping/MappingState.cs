namespace NE107.Business.Mapping
{
    /// <summary>
    /// Where the mapping stands against the device.
    /// </summary>
    public enum MappingState
    {
        Read,
        Reading,
        Writing,
        Written,
        Default,
        Changed,
        Error
    }
}
