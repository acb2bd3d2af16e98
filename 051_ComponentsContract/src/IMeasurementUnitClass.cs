using System.Collections.Generic;

namespace Components.Contract
{
    /// <summary>
    /// A named group of units of one quantity, e.g. Length.
    /// </summary>
    public interface IMeasurementUnitClass
    {
        string Name { get; }

        IEnumerable<IMeasurementUnit> Units { get; }
    }
}
