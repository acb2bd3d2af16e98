using HMI.Core.Infrastructure.Interfaces;
using Utils.Communication;

namespace BlockData.Contract.HeaderData.FF
{
    /// <summary>
    /// The FF header block as the HMI contract hands it in; its readable arguments are the header.
    /// </summary>
    public interface IFFHeaderDataArguments : IServiceArguments, IHmiContract
    {
    }
}
