namespace NE107.Business.Payload.Components
{
    /// <summary>
    /// A measurement as the status panel shows it.
    /// </summary>
    public class MeasurementValue
    {
        public MeasurementValue(string name, string value, string unit)
        {
            this.Name = name;
            this.Value = value;
            this.Unit = unit;
        }

        public string Name { get; private set; }

        public string Value { get; private set; }

        public string Unit { get; private set; }
    }
}
