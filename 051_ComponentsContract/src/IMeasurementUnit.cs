using System;

namespace Components.Contract
{
    /// <summary>
    /// A unit of measurement: Value is the device's unit code, Factor and Offset relate it to the
    /// basic unit of its class.
    /// </summary>
    public interface IMeasurementUnit : IEquatable<IMeasurementUnit>
    {
        string Name { get; }

        string Value { get; }

        double Factor { get; }

        double Offset { get; }

        bool NegativeValuesAllowed { get; }
    }
}
