using System.IO;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Defines the interface for a component which can map a resource id to a stream.
    /// E.g. it can be used to load a text table stream from an assembly using resource path.
    /// The HMI contract author must know the resource names by using ILDasm utility for his assembly.
    /// </summary>
    public interface IHmiContractResourceResolver
    {
        /// <summary>
        /// Gets a stream for the given resource id.
        /// </summary>
        /// <param name="resourceId">Resource identifier. This must be the full resource name.</param>
        /// <returns>
        /// An instance of Stream if a resource was found with the specified id.
        /// If resource id is not found, then null is returned.
        /// </returns>
        Stream GetResourceStream(string resourceId);
    }
}
