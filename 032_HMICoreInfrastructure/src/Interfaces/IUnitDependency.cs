using System.Collections.Generic;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the Unit Dependency interface.
    /// </summary>
    public interface IUnitDependency
    {
        /// <summary>
        /// Gets the unit dependency parameters.
        /// </summary>
        IEnumerable<IArgument> UnitDependencyParams { get; }
    }
}
