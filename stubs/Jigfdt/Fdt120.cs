// Stand-in for the FDT 1.2.1 interfaces of the interop (kept in Jigfdt.Fdt100, where the code imports them): only the members that the project's code uses.
namespace Jigfdt.Fdt100
{
    public interface IDtm2
    {
        bool Environment2(string systemTag, IFdtContainer container, string frameInfo);
        bool SetSystemGuiLabel(string systemGuiLabel);
    }

    public interface IDtmInformation2
    {
        string GetDeviceIdentificationInformation(string request, string protocolId);
    }

    public interface IFdtCommunicationEvents2
    {
        void OnConnectResponse2(string invokeId, string parentInformation, string response);
    }

    /// <summary>Access to the instance data and, online, to the device data item by item.</summary>
    public interface IDtmSingleInstanceDataAccess
    {
        string GetItemList();
        string Read(string itemSelectionList);
        string Write(string itemList);
        void ItemListRequest(string invokeId);
        void ReadRequest(string invokeId, string itemSelectionList);
        void WriteRequest(string invokeId, string itemList);
        bool CancelRequest(string invokeId);
    }

    /// <summary>The device side of the single-data access; the same members as the instance side.</summary>
    public interface IDtmSingleDeviceDataAccess
    {
        string GetItemList();
        string Read(string itemSelectionList);
        string Write(string itemList);
        void ItemListRequest(string invokeId);
        void ReadRequest(string invokeId, string itemSelectionList);
        void WriteRequest(string invokeId, string itemList);
        bool CancelRequest(string invokeId);
    }
}
