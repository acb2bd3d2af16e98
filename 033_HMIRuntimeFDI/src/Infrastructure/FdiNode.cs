using Fdi.DataTypes;

namespace HMI.Runtime.FDI.Infrastructure
{
    /// <summary>
    /// Plain data holder for one device parameter. Only Value can be set from outside this
    /// assembly.
    /// </summary>
    public class FdiNode : IFdiNode
    {
        /// <summary>
        /// Flag to check if the node is default or not
        /// </summary>
        public bool IsDefault { get; internal set; }

        /// <summary>
        /// Node name
        /// </summary>
        public string Name { get; internal set; }

        /// <summary>
        /// Node label
        /// </summary>
        public string Label { get; internal set; }

        /// <summary>
        /// Node description
        /// </summary>
        public string Description { get; internal set; }

        /// <summary>
        /// Flag to check if the node is locked or not
        /// </summary>
        public bool LockedStatus { get; internal set; }
        
        /// <summary>
        /// Node value
        /// </summary>
        public object Value { get; set; }

        /// <summary>
        /// Node data type enum
        /// </summary>
        public DataType DataType { get; internal set; }

        /// <summary>
        /// Value rank - for array arguments
        /// </summary>
        public int ValueRank { get; internal set; }

        /// <summary>
        /// Array dimensions - for array arguments
        /// </summary>
        public uint[] ArrayDimensions { get; internal set; }

        public AccessRight AccessRights { get; internal set; }

        public AccessRight UserAccessRights { get; internal set; }

        public double ScalingFactor { get; internal set; }

        public object EURange { get; internal set; }

        public EUInfo EngineeringUnits { get; internal set; }

        public EnumEntry[] EnumValues { get; internal set; }

        public string CurrentLabel { get; internal set; }

        public string[] OptionNames { get; internal set; }

        /// <summary>
        /// Constructor for default FdiNode
        /// </summary>
        /// <param name="defaultName"></param>
        public FdiNode(string defaultName)
        {
            this.Name = defaultName;
            this.DataType = DataType.String;
            this.IsDefault = true;
        }
    }
}
