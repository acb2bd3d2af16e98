/*
 * Guards for communication arguments. ThrowIfNull raises ArgumentNullException for a null
 * reference, and ValidateArguments accepts a sequence only when it is non-empty and every argument
 * carries a CommunicationId.
 */
using System;
using System.Collections.Generic;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.Utils.Services.Communication
{
	public static class CommunicationArgsChecker
	{
        public static void ThrowIfNull(object obj, string exceptionMessage)
        {
            // A boxed value type is never null. The single-string ArgumentNullException
            // constructor takes the message as the parameter name.
            if (!(obj is ValueType) && obj == null)
            {
                throw new ArgumentNullException(exceptionMessage);
            }
        }

        public static bool ValidateArguments(IEnumerable<IArgument> arguments)
        {
            ThrowIfNull(arguments, "Input arguments cannot be null");

            bool isValid = true;
            bool emptyInput = true;

            foreach (IArgument arg in arguments)
            {
                emptyInput = false;
                // CommunicationId
                if (string.IsNullOrEmpty(arg.CommunicationId))
                {
                    isValid = false;
                    // The first argument with a null or empty CommunicationId ends the loop with
                    // false; a null element throws instead.
                    break;
                }
            }

            if (emptyInput)
            {
                // An empty sequence, e.g. an empty array, returns false.
                return false;
            }

            return isValid;
        }
    }
}
