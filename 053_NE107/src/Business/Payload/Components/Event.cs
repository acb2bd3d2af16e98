namespace NE107.Business.Payload.Components
{
    /// <summary>
    /// A single device event. Where several events share their group's status bit, each has an
    /// extended bit: bit ExtendedBitIndex of extended parameter ExtendedParameterIndex (both
    /// counted from 1; 0 means none).
    /// </summary>
    public class Event
    {
        public string Label { get; set; }

        public string Description { get; set; }

        /// <summary> What to do about the event.</summary>
        public string Measures { get; set; }

        public bool Enabled { get; set; } = true;

        public int ExtendedBitIndex { get; set; }

        public int ExtendedParameterIndex { get; set; }

        internal bool HasExtendedBit => this.ExtendedBitIndex > 0 && this.ExtendedParameterIndex > 0;
    }
}
