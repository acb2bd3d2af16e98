using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;

namespace NE107.Contract
{
    /// <summary>
    /// Maps the flat argument list of the HART NE107 plug-ins to their contract:
    /// 0-5 as in <see cref="NE107ContractConfig"/> (5: n, the number of status bytes),
    /// then n device status bytes (command 48), and the measurements to the end.
    /// </summary>
    public class HARTNE107Contract : IHARTNE107Contract
    {
        public HARTNE107Contract(IHmiContractContext context)
        {
            IArgument[] arguments = context.Arguments;
            this.Config = new NE107ContractConfig(arguments, context.Environment);
            int count = this.Config.Count.GetValueAsInt();
            this.Config.StatusArguments = arguments.SubArray(6, count);
            this.Config.MeasurementArguments = arguments.SubArray(6 + count, arguments.Length - 6 - count);
        }

        public BusType BusType => BusType.HART;

        public IHmiContractResourceResolver ResourceResolver => null;

        public bool IsCompressionEnabled => this.Config.CompressionEnabled.GetValueAsInt() != 0;

        public NE107ContractConfig Config { get; private set; }
    }
}
