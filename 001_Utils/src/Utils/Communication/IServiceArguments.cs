/*
 * Argument groups that can also supply the arguments to be read.
 */
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace Utils.Communication
{
    public interface IServiceArguments : IArgumentGroups
    {
        IArgument[] GetReadableArguments();
    }
}
