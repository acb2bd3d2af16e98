// Stand-in for the FDT 1.2 interop (Jigfdt.Fdt100): only the members that the project's code uses.
namespace Jigfdt.Fdt100
{
    /// <summary>The ActiveX user interface of a DTM, as the frame application sees it.</summary>
    public interface IDtmActiveXControl
    {
        /// <summary>Binds the control to the DTM and the function (an FDT FunctionCall document) it shows.</summary>
        bool Init(IDtm dtm, string functionCall);
        /// <summary>The frame closes the control; False keeps it open.</summary>
        bool PrepareToRelease();
    }

    /// <summary>The access level of the user, as the frame reports it in the user information.</summary>
    public enum FdtUserLevel
    {
        fulNoAccess = 0,
        fulOperator = 1,
        fulObserver = 2,
        fulMaintenance = 3,
        fulPlanningEngineer = 4,
        fulAdministrator = 5,
        fulOEMService = 6
    }

    public interface IFdtChannelCollection
    {
        int Count { get; }
        /// <summary>The channel at a position (int) or with a channel id (string).</summary>
        object Item(object index);
    }

    /// <summary>Frame services a DTM calls on its container.</summary>
    public interface IFdtContainer
    {
        bool LockDataSet(string systemTag);
        bool UnlockDataSet(string systemTag);
    }

    /// <summary>Events a DTM sends to the frame.</summary>
    public interface IDtmEvents
    {
        void OnErrorMessage(string systemTag, string errorMessage);
        void OnFunctionChanged(string systemTag);
        void OnInvokedFunctionFinished(string invokeId, string systemTag, bool success);
        void OnUploadFinished(string invokeId, bool success);
        void OnDownloadFinished(string invokeId, bool success);
        void OnOnlineStateChanged(string systemTag, bool onlineState);
        void OnParameterChanged(string systemTag, string parameter);
        void OnPreparedToRelease(string systemTag);
        void OnPreparedToReleaseCommunication(string systemTag);
        bool SaveRequest(string systemTag);
        void OnItemListResponse(string invokeId, string response);
        void OnReadResponse(string invokeId, string response);
        void OnWriteResponse(string invokeId, string response);
    }

    /// <summary>FDT 1.2.1 events a DTM sends to the frame.</summary>
    public interface IDtmEvents2
    {
        void OnStateChanged(string systemTag, string stateChange);
    }

    /// <summary>The communication channel the frame hands to a DTM.</summary>
    public interface IFdtCommunication
    {
        bool ConnectRequest(IFdtCommunicationEvents callback, string invokeId, string protocolId, string fieldbusFrame);
        bool DisconnectRequest(string invokeId, string fieldbusFrame);
        bool TransactionRequest(string invokeId, string fieldbusFrame);
        void Abort(string communicationReference);
    }

    public interface IFdtCommunicationEvents
    {
        void OnAbort(string communicationReference);
        void OnConnectResponse(string invokeId, string response);
        void OnDisconnectResponse(string invokeId, string response);
        void OnTransactionResponse(string invokeId, string response);
    }

    public interface IFdtEvents
    {
        void OnChildParameterChanged(string systemTag);
        void OnLockDataSet(string systemTag, string userName);
        void OnParameterChanged(string systemTag, string parameter);
        bool OnUnlockDataSet(string systemTag, string userName);
    }

    public interface IDtm
    {
        bool Config(string userInfo);
        bool Environment(string systemTag, IFdtContainer container);
        string GetFunctions(string operationState);
        bool InitNew(string deviceType);
        bool InvokeFunctionRequest(string invokeId, string functionCall);
        bool PrepareToDelete();
        bool PrepareToRelease();
        bool PrepareToReleaseCommunication();
        bool PrivateDialogEnabled(bool enabled);
        bool ReleaseCommunication();
        bool SetCommunication(IFdtCommunication communication);
        bool SetLanguage(int languageId);
    }

    public interface IDtmChannel
    {
        IFdtChannelCollection GetChannels();
    }

    /// <summary>A channel of a DTM, as the frame reads and writes its parameters.</summary>
    public interface IFdtChannel
    {
        string GetChannelPath();
        string GetChannelParameters(string parameterPath, string protocolId);
        bool SetChannelParameters(string parameterPath, string protocolId, string xmlDocument);
    }

    public interface IDtmInformation
    {
        string GetInformation();
    }

    public interface IDtmOnlineParameter
    {
        bool CancelAction(string invokeId);
        bool DownloadRequest(string invokeId, string parameterPath);
        bool UploadRequest(string invokeId, string parameterPath);
    }

    public interface IDtmParameter
    {
        string GetParameters(string parameterPath);
        bool SetParameters(string parameterPath, string xmlDocument);
    }

    public interface IDtmActiveXInformation
    {
        string GetActiveXGuid(string functionCall);
        string GetActiveXProgId(string functionCall);
    }

    public interface IDtmDocumentation
    {
        string GetDocumentation(string functionCall);
    }

    public interface IDtmDiagnosis
    {
        bool Compare();
        bool InitCompare(string systemTag);
        bool ReleaseCompare();
        bool Verify();
    }

    public interface IDtmOnlineDiagnosis
    {
        string Compare();
        string GetDeviceStatus();
    }
}
