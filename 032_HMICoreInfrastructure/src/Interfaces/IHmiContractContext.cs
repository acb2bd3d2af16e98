namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Contract context provides instances of services or objects available at host.
    /// </summary>
    public interface IHmiContractContext
    {
        /// <summary>
        /// Gets data arguments required by HMI contract.
        /// </summary>
        IArgument[] Arguments { get; }

        /// <summary>
        /// Gets the device enviornment.
        /// </summary>
        IEnvironment Environment { get; }

        /// <summary>
        /// Gets TextTable needed by the HMI contract.
        /// </summary>
        ITextTable TextTable { get; }
    }
}
