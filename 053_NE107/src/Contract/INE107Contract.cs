using HMI.Core.Infrastructure.Interfaces;

namespace NE107.Contract
{
    /// <summary>
    /// Contract of the NE107 status plug-ins (compact panel and detailed status).
    /// </summary>
    public interface INE107Contract : IHmiContract
    {
        /// <summary>
        /// Gets whether several events share one status bit and are told apart by extended bits.
        /// </summary>
        bool IsCompressionEnabled { get; }

        /// <summary>
        /// Gets the arguments of the plug-in by their roles.
        /// </summary>
        NE107ContractConfig Config { get; }
    }
}
