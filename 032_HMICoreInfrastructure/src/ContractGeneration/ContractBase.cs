using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Core.Infrastructure.ContractGeneration
{
    /// <summary>
    /// Base of the generated contract views over the flat argument array of a plug-in.
    /// </summary>
    public abstract class ContractBase
    {
        protected ContractBase(IArgument[] arguments, IEnvironment environment)
        {
            this.Arguments = arguments;
            this.Environment = environment;
        }

        public IArgument[] Arguments { get; private set; }

        public IEnvironment Environment { get; private set; }
    }
}
