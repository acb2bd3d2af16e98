using System.Runtime.InteropServices;

namespace VALMERIA.HART.FDT12
{
    /// <summary>
    /// The COM event interface of the DTM's GUI control (it raises no events of its own).
    /// </summary>
    [Guid(DtmGuiControl.EventsId)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface DtmGuiEvents
    {
    }

    /// <summary>
    /// The COM event interface of the DTM main object (it raises no events of its own).
    /// </summary>
    [Guid(DtmMain.EventsId)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface DtmMainEvents
    {
    }
}
