namespace MIDETRA.DTM.PrivateFunctions
{
    /// <summary>
    /// Implementers must also satisfy every member of Interfaces.IExternGUIControl.
    /// </summary>
    public interface IExternGUIControl2:Interfaces.IExternGUIControl
    {
        event OpenDTMFunctionNodeRequestedEventHandler OpenDTMFunctionNodeRequestedEvent;
        event ReadWriteRequestedEventHandler ReadWriteRequestedEvent;
    }
}
