/*
 * Holds one node of a browsed FDI data model. Path, name and label come from a BrowseResult or are
 * given directly and stay fixed, while Parent and SubNodes are settable so that callers can link
 * the tree. Each node starts with no parent and an empty child list.
 */
using Fdi.DeviceAccess;
using System.Collections.Generic;

namespace HMI.Runtime.FDI.Services.Communication
{
    class FdiDataModelNode : IFdiDataModelNode
    {
        public string Label { get; private set; }
        public string Name { get; private set; }
        public string NodePath { get; private set; }

        public IFdiDataModelNode Parent { get; set; }
        public IList<IFdiDataModelNode> SubNodes { get; set; }

        public FdiDataModelNode(BrowseResult node)
        {
            this.NodePath = node.NodePath;
            this.Label = node.Label;
            this.Name = node.Name;
            this.SubNodes = new List<IFdiDataModelNode>();
            this.Parent = null;
        }

        public FdiDataModelNode(string nodePath, string name, string label)
        {
            this.NodePath = nodePath;
            this.Label = label;
            this.Name = name;
            this.SubNodes = new List<IFdiDataModelNode>();
            this.Parent = null;
        }
    }
}
