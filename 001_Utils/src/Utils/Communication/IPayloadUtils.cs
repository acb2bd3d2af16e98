/*
 * A payload that holds a data block, which ReadState refreshes from the read arguments through
 * UpdateData.
 */
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace Utils.Communication
{
    public interface IPayloadUtils : IPayload
    {
        IDataBlock DataBlock { get; }

        void UpdateData(IServiceArguments readArguments);
    }
}
