using System;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents a component which provides access to the HMIContract available in a HMI Package assembly file.
    /// </summary>
    public interface IHmiContractProvider
    {
        /// <summary>
        /// Creates an instance of IHmiContract.
        /// </summary>
        /// <param name="contractType">The type of IHmiContract to create.</param>
        /// <param name="context">IHmiContractContext instance.</param>
        /// <param name="assemblyName">The name of the assembly containing the HMIContract</param>
        /// <returns>An instance of IHmiContract.</returns>
        IHmiContract GetContract(Type contractType, IHmiContractContext context, string assemblyName);
    }
}
