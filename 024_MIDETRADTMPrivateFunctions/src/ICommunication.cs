namespace MIDETRA.DTM.PrivateFunctions
{
    /// <summary>
    /// Reads and writes communication items of the device; the answers come as events.
    /// </summary>
    public interface ICommunication
    {
        TDeviceConnectionStatus DeviceCommunicationStatus { get; }

        bool openConnection(TValidateType aValidateType);
        void closeConnection();
        void writeAsync(string aItem, string aValue);
        void readAsyncGroup(string[] aItems);
        void writeAsyncGroup(string[] aItems, string[] aValues);
        void abortAllAsync();

        event ReadAsyncEventHandler ReadAsyncEvent;
        event WriteAsyncEventHandler WriteAsyncEvent;
        event ErrorAsyncEventHandler ErrorAsyncEvent;
    }

    public delegate void ReadAsyncEventHandler(IReadItemEventArgs aArgs);

    public delegate void WriteAsyncEventHandler(ICommunicationItemEventArgs aArgs);

    public delegate void ErrorAsyncEventHandler(ICommunicationItemEventArgs aArgs);

    /// <summary>
    /// The answer of the device to one communication item.
    /// </summary>
    public interface ICommunicationItemEventArgs
    {
        string Item { get; }
        byte[] ResponseCode { get; }
        TResponseCodeClass ResponseCodeClass { get; }
        string ResponseCodeText { get; }
    }

    public interface IReadItemEventArgs : ICommunicationItemEventArgs
    {
        string Value { get; }
    }

    public enum TResponseCodeClass
    {
        rcClassOk,
        rcClassError
    }

    /// <summary>
    /// How openConnection checks that the connected device fits the DTM.
    /// </summary>
    public enum TValidateType
    {
        DefaultValidation,
        VALIDATETYPE_FORCED,
        WithoutValidataion
    }

    public enum TDeviceConnectionStatus
    {
        CMNSTATUS_NOT_PRESENT,
        CMNSTATUS_ACTIVE,
        CMNSTATUS_COMM_ERROR
    }
}
