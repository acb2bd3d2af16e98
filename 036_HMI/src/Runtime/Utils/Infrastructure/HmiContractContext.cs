/*
 * Bundles the arguments, environment and text table, set only by the constructor; an instance can
 * serve as the context that GetContract passes to a contract's constructor.
 */
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.Utils.Infrastructure
{
    public class HmiContractContext : IHmiContractContext
    {
        public HmiContractContext(IArgument[] arguments, IEnvironment environment, ITextTable textTable)
        {
            Arguments = arguments;
            Environment = environment;
            TextTable = textTable;
        }

        public IArgument[] Arguments { get; private set; }

        public IEnvironment Environment { get; private set; }

        public ITextTable TextTable { get; private set; }
    }
}
