/*
 * Shared header data types: a read-completion callback signature and the operation kinds a payload
 * can carry.
 */
using BlockData.DataModel;
using BlockData.Contract.HeaderData;

namespace HeaderData.Business
{
    public delegate void HeaderDataReadDoneHandler(IHeaderDataBlock data, bool success);

    public enum HeaderDataOperation
    {
        None,
        Read,
    }
}
