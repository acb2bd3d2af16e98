namespace MIDETRA.DTM.PrivateFunctions
{
    /// <summary>
    /// Implementers must also satisfy every member of IExternGUIControl.
    /// </summary>
    public interface IExternGUIControl2:IExternGUIControl
    {
        new event OpenDTMFunctionNodeRequestedEventHandler OpenDTMFunctionNodeRequestedEvent;
        new event ReadWriteRequestedEventHandler ReadWriteRequestedEvent;
    }
}
