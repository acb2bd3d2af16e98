using System.Collections.Generic;
using Utils.Communication;

namespace BlockData.Contract.HeaderData
{
    /// <summary>
    /// The header block's values, by argument id.
    /// </summary>
    public interface IHeaderDataBlock : IDataBlock
    {
        IDictionary<string, string> Values { get; }
    }
}
