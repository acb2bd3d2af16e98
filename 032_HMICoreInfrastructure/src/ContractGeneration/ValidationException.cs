using System;

namespace HMI.Core.Infrastructure.ContractGeneration
{
    /// <summary>
    /// Thrown when the arguments handed to a contract do not have the layout it was generated for.
    /// </summary>
    public class ValidationException : Exception
    {
        public ValidationException(string message)
            : base(message)
        {
        }
    }
}
