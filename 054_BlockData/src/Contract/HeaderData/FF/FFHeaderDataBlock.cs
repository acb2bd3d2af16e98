/*
 * Copies the readable arguments of an FF header contract into Values, keyed by argument id.
 */
using System.Collections.Generic;
using HMI.Core.Infrastructure.Interfaces;
using Utils.Communication;

namespace BlockData.Contract.HeaderData.FF
{
    public class FFHeaderDataBlock : IHeaderDataBlock
    {
        public IDictionary<string, string> Values { get; } = new Dictionary<string, string>();

        public void FromContract(IServiceArguments contract)
        {
            // Clearing first drops ids left by an earlier call.
            Values.Clear();
            foreach (IArgument argument in (contract as IFFHeaderDataArguments).GetReadableArguments())
            {
                // An indexer assignment, so a repeated id keeps its last value and does not throw.
                Values[argument.Id] = argument.Value;
            }
        }
    }
}
