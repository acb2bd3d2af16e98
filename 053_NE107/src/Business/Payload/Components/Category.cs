namespace NE107.Business.Payload.Components
{
    /// <summary>
    /// An NE107 category (e.g. failure, function check). The category of mask bit 0 is the one of
    /// an event group that the device reports in no category.
    /// </summary>
    public class Category
    {
        public int Id { get; set; }

        public string Label { get; set; }

        public string Description { get; set; }

        public string IconName { get; set; }

        /// <summary> Position of the category's bit in an event group's category mask.</summary>
        public int MaskBit { get; set; }

        public ulong Mask => 1UL << this.MaskBit;
    }
}
