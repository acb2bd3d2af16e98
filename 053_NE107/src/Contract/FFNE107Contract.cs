using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;

namespace NE107.Contract
{
    /// <summary>
    /// Maps the flat argument list of the FF NE107 plug-ins to their contracts:
    /// 0-5 as in <see cref="NE107ContractConfig"/> (5: n, the number of extended parameters),
    /// 6-9 FD_MAINT_ACTIVE, FD_OFFSPEC_ACTIVE, FD_CHECK_ACTIVE, FD_FAIL_ACTIVE (the categories of mask bit 1 to 4),
    /// 10-13 FD_MAINT_MAP, FD_OFFSPEC_MAP, FD_CHECK_MAP, FD_FAIL_MAP,
    /// then n FD_EXTENDED_ACTIVE_1..n, n FD_EXTENDED_MAP_1..n, and the measurements to the end.
    /// </summary>
    public class FFNE107Contract : IFFNE107Contract, IFFNE107MappingContract
    {
        private const int CategoryWords = 4;

        public FFNE107Contract(IHmiContractContext context)
        {
            IArgument[] arguments = context.Arguments;
            this.Config = new NE107ContractConfig(arguments, context.Environment);
            int count = this.Config.Count.GetValueAsInt();
            int extended = 6 + 2 * CategoryWords;
            int measurements = extended + 2 * count;
            this.Config.StatusArguments = arguments.SubArray(6, CategoryWords);
            this.Config.MappingArguments = arguments.SubArray(6 + CategoryWords, CategoryWords);
            this.Config.ExtendedStatusArguments = arguments.SubArray(extended, count);
            this.Config.ExtendedMappingArguments = arguments.SubArray(extended + count, count);
            this.Config.MeasurementArguments = arguments.SubArray(measurements, arguments.Length - measurements);
        }

        public BusType BusType => BusType.FoundationFieldbus;

        public IHmiContractResourceResolver ResourceResolver => null;

        public bool IsCompressionEnabled => this.Config.CompressionEnabled.GetValueAsInt() != 0;

        public NE107ContractConfig Config { get; private set; }
    }
}
