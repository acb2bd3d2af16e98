using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using Conversion.Business.Interfaces;

namespace Conversion.Business.DeviceCommunication
{
    /// <summary>
    /// Device communication payload
    /// Once the writing has been successful, the payload will contain
    /// the same arguments that were passed to perform the writing
    /// </summary>
    public class DeviceComunicationPayload : IPayload
    {
        /// <summary>
        /// The written argument group
        /// </summary>
        public IArgumentGroups ArgumentGroup { get; set; }
        /// <summary>
        /// Type of operation was performed
        /// </summary>
        public eOperationType OperationType { get; set; }
    }
}
