using System.Collections.Generic;

namespace HMI.Runtime.FDI.Services.Communication
{
    /// <summary>
    /// Indicates that the browse of the root menus has been completed.
    /// </summary>
    /// <param name="browsedDataModel">The root menus with the nodes found below them.</param>
    /// <param name="isComplete">Whether the whole browse has ended.</param>
    public delegate void BrowseRequestCompleted(IList<IFdiDataModelNode> browsedDataModel, bool isComplete);
}
