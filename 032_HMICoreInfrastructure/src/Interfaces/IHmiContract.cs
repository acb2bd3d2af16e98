using HMI.Core.Infrastructure.Enumerations;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents an HMI contract
    /// </summary>
    public interface IHmiContract
    {
        /// <summary>
        /// Gets the type of the Bus for which this contract has been created.
        /// </summary>
        BusType BusType { get; }

        /// <summary>
        /// Stream resolver to find resources name in HMI Package.
        /// </summary>
        IHmiContractResourceResolver ResourceResolver { get; }
    }
}
