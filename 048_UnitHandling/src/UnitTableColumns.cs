namespace UnitHandling
{
    /// <summary>
    /// Class that contains the known Table Headers { UnitTableColumns.Name, UnitTableColumns.Value, UnitTableColumns.Factor, UnitTableColumns.Offset }.
    /// </summary>
    public static class UnitTableColumns
    {
        /// <summary>
        /// Column header for name
        /// </summary>
        public const string Name = "Name";

        /// <summary>
        /// Column header for value
        /// </summary>
        public const string Value = "Value";

        /// <summary>
        /// Column header for factor
        /// </summary>
        public const string Factor = "Factor";

        /// <summary>
        /// Column header for offset
        /// </summary>
        public const string Offset = "Offset";
    }
}
