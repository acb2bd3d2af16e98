using HMI.Core.Infrastructure.ContractGeneration;
using HMI.Core.Infrastructure.Interfaces;

namespace NE107.Contract
{
    /// <summary>
    /// Typed view over the flat argument list of the NE107 plug-ins. Every bus starts with the same
    /// six arguments; the bus contract cuts the rest into the status, mapping and measurement slices.
    /// </summary>
    public class NE107ContractConfig : ContractBase
    {
        public NE107ContractConfig(IArgument[] arguments, IEnvironment environment) : base(arguments, environment)
        {
            this.StatusArguments = new IArgument[0];
            this.MappingArguments = new IArgument[0];
            this.ExtendedStatusArguments = new IArgument[0];
            this.ExtendedMappingArguments = new IArgument[0];
            this.MeasurementArguments = new IArgument[0];
        }

        /// <summary> Its value names the information set of the categories.</summary>
        public IArgument Categories => this.Arguments[0];

        /// <summary> Its value names the information set of the event groups.</summary>
        public IArgument EventGroups => this.Arguments[1];

        /// <summary> Its value names the information set of the events.</summary>
        public IArgument Events => this.Arguments[2];

        /// <summary> 1 when the events of a group are told apart by extended bits, else 0.</summary>
        public IArgument CompressionEnabled => this.Arguments[3];

        /// <summary> Index of the measurement that the compact panel shows.</summary>
        public IArgument SelectedMeasurementIndex => this.Arguments[4];

        /// <summary> Number of the bus's variable-length status arguments.</summary>
        public IArgument Count => this.Arguments[5];

        /// <summary> The device status words.</summary>
        public IArgument[] StatusArguments { get; set; }

        /// <summary> The words that map the event groups to the categories.</summary>
        public IArgument[] MappingArguments { get; set; }

        /// <summary> The words of the extended event bits.</summary>
        public IArgument[] ExtendedStatusArguments { get; set; }

        /// <summary> The words that enable the extended events.</summary>
        public IArgument[] ExtendedMappingArguments { get; set; }

        /// <summary> Three arguments a measurement: value, unit code, and the information set of its units.</summary>
        public IArgument[] MeasurementArguments { get; set; }
    }
}
