using System.Collections.Generic;

namespace HMI.Runtime.FDI.Services.Communication
{
    /// <summary>
    /// A node of the browsed device data model.
    /// </summary>
    public interface IFdiDataModelNode
    {
        string Label { get; }

        string Name { get; }

        string NodePath { get; }

        IFdiDataModelNode Parent { get; set; }

        IList<IFdiDataModelNode> SubNodes { get; set; }
    }
}
