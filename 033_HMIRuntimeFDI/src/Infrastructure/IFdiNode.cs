using Fdi.DataTypes;

namespace HMI.Runtime.FDI.Infrastructure
{
    /// <summary>
    /// A device parameter as an Argument wraps it.
    /// </summary>
    public interface IFdiNode
    {
        string Name { get; }

        object Value { get; set; }

        DataType DataType { get; }

        EUInfo EngineeringUnits { get; }
    }
}
