namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the Navigation class.
    /// </summary>
    public interface INavigation
    {
        /// <summary>
        /// Opens the tree node with supplied node id.
        /// </summary>
        /// <param name="functionId">Id of tree for e.g. The Device Type Manager routine.</param>
        /// <param name="nodeId">Node id of the node to open e.g. $ServiceGroup.</param>
        void Open(string functionId, string nodeId);
    }
}
