namespace ConversionTable.Business
{
    /// <summary>
    /// Conversion table operation enum
    /// </summary>
    public enum ConversionTableOperation
    {
        /// <summary>
        /// None
        /// </summary>
        None,
        /// <summary>
        /// Read
        /// </summary>
        Read,
        /// <summary>
        /// Write
        /// </summary>
        Write
    }
}
