// Stand-in for the COM interop part of the FDT 1.2 interop (Jigfdt.COMInterop): IPersistStreamInit on the
// obsolete UCOMIStream, as the frame saves and loads a DTM's instance data.
#pragma warning disable 618
using System.Runtime.InteropServices;

namespace Jigfdt.COMInterop
{
    public interface UCOMIPersistStreamInit
    {
        int IsDirty();
        void GetSizeMax(ref long pcbSize);
        void InitNew();
        void Load(UCOMIStream pStm);
        void Save(UCOMIStream pStm, bool fClearDirty);
    }
}
