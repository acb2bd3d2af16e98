using System.Collections.Generic;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Interface for DependencyTrigger to update arguments
    /// </summary>
    public interface IDependencyTrigger
    {
        /// <summary>
        /// Update unit dependent parameters.
        /// </summary>
        /// <param name="parameter">Processing parameter</param>
        /// <param name="parameters">Unit dependent parameters</param>
        /// <returns>Collection of arguments</returns>
        List<IArgument> UpdateDependencyParams(IArgument parameter, IUnitDependency parameters);
    }
}
