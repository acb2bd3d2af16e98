Option Strict On
Option Explicit On

Imports System.Xml
Imports MIDETRA.DTM.Global.Tracing

''' <summary>
''' The runtime context of one DTM instance: it holds every runtime object that the FDT
''' interface and the device business share.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public MustInherit Class CRTContext

    Private m_Tracer As CRTMethodTracer
    Private m_XmlHelpers As CRTXmlHelpers
    Private m_Translator As CRTTranslator
    Private m_FDTContainer As CRTFDTContainer
    Private m_Communicator As CRTCommunicator
    Private m_DtmDataState As CRTDtmDataState
    Private m_DtmSingleData As CRTDtmSingleData
    Private m_DtmInformation As CRTDtmInformation
    ''' <summary>
    ''' Created at declaration, before the constructor body runs, unlike the objects that need the
    ''' context.
    ''' </summary>
    Private m_DtmParameters As New CRTDtmParameters()
    Private m_Diagnosis As CRTDiagnosis
    Private m_AuditTrail As CRTAuditTrail
    Private m_UserInformation As New CRTUserInformation()
    Private m_DtmDeviceInfo As New CRTDtmInit()
    Private m_FunctionMan As CRTFunctionManager
    Private m_DataModel As IRTDataModel
    Private m_DtmInterface As CRTDtmInterface
    ''' <summary>
    ''' Stamped into every communication packet and passed to the frame with its events.
    ''' </summary>
    Private m_strSystemTag As String = ""
    Private m_strSystemGuiLabel As String = ""
    ''' <summary>
    ''' The language in use until the property is set.
    ''' </summary>
    Private m_nCurrentLanguageId As Integer = 1033
    Private m_bPrivateDialogEnabled As Boolean = True
    Private m_bAsyncSaveBehavior As Boolean = False
    Private m_bAcceptCommRequestWhileGoingOffline As Boolean = True
    ''' <summary>
    ''' Shared by all contexts in the process, so invoke ids never repeat across DTM instances.
    ''' </summary>
    Private Shared m_nInvokeIdCounter As Integer = 0

    ''' <summary>
    ''' Each runtime object receives this context while a derived context's own constructor has not
    ''' yet run. DataModel and DtmInterface stay Nothing until they are assigned through their
    ''' properties.
    ''' </summary>
    Public Sub New()
        ' The tracer is created without a context.
        m_Tracer = New CRTMethodTracer(Nothing)
        m_XmlHelpers = New CRTXmlHelpers()
        m_Translator = New CRTTranslator(Me)
        m_FDTContainer = New CRTFDTContainer(Me)
        m_Communicator = New CRTCommunicator(Me)
        m_DtmDataState = New CRTDtmDataState(Me)
        m_DtmSingleData = New CRTDtmSingleData(Me)
        m_DtmInformation = New CRTDtmInformation(Me)
        m_Diagnosis = New CRTDiagnosis(Me)
        m_AuditTrail = New CRTAuditTrail(Me)
        m_FunctionMan = New CRTFunctionManager(Me)
    End Sub

    ''' <summary>
    ''' Sets the installation folder of the DTM (the folder of its assemblies and of its XMLData
    ''' folder). Derived contexts read their settings here.
    ''' </summary>
    Public Overridable Sub Initialize(ByVal aAppPath As String)
        ' An override that skips MyBase.Initialize leaves XmlHelpers without its application path.
        m_XmlHelpers.AppPath = aAppPath
    End Sub

    ''' <summary>
    ''' The arguments of a private function: one per named parameter or constant (a text in quotes).
    ''' </summary>
    Public MustOverride Function CreateFunctionArguments(ByVal aNames As String()) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument()

    ''' <summary>
    ''' The application environment handed to a private function.
    ''' </summary>
    Public MustOverride Function CreateAppEnvironment() As MIDETRA.DTM.PrivateFunctions.IAppEnvironment

#Region "Runtime objects"

    Public ReadOnly Property Tracer() As CRTMethodTracer
        Get
            Return m_Tracer
        End Get
    End Property

    Public ReadOnly Property XmlHelpers() As CRTXmlHelpers
        Get
            Return m_XmlHelpers
        End Get
    End Property

    Public ReadOnly Property Translator() As CRTTranslator
        Get
            Return m_Translator
        End Get
    End Property

    Public ReadOnly Property FDTContainer() As CRTFDTContainer
        Get
            Return m_FDTContainer
        End Get
    End Property

    Public ReadOnly Property Communicator() As CRTCommunicator
        Get
            Return m_Communicator
        End Get
    End Property

    Public ReadOnly Property DtmDataState() As CRTDtmDataState
        Get
            Return m_DtmDataState
        End Get
    End Property

    Public ReadOnly Property DtmSingleData() As CRTDtmSingleData
        Get
            Return m_DtmSingleData
        End Get
    End Property

    Public ReadOnly Property DtmInformation() As CRTDtmInformation
        Get
            Return m_DtmInformation
        End Get
    End Property

    Public ReadOnly Property DtmParameters() As CRTDtmParameters
        Get
            Return m_DtmParameters
        End Get
    End Property

    Public ReadOnly Property Diagnosis() As CRTDiagnosis
        Get
            Return m_Diagnosis
        End Get
    End Property

    Public ReadOnly Property AuditTrail() As CRTAuditTrail
        Get
            Return m_AuditTrail
        End Get
    End Property

    Public ReadOnly Property UserInformation() As CRTUserInformation
        Get
            Return m_UserInformation
        End Get
    End Property

    Public ReadOnly Property FunctionMan() As CRTFunctionManager
        Get
            Return m_FunctionMan
        End Get
    End Property

    Public ReadOnly Property OnlineParameters() As IRTOnlineParameters
        Get
            ' Nothing when no data model is set or when it does not implement IRTOnlineParameters.
            Return TryCast(m_DataModel, IRTOnlineParameters)
        End Get
    End Property

    ''' <summary>
    ''' The device type of the instance, set by InitNew or when the instance data is loaded.
    ''' </summary>
    Public Property DtmDeviceInfo() As CRTDtmInit
        Get
            ' Starts as a fresh CRTDtmInit, so it is never Nothing unless set to Nothing.
            Return m_DtmDeviceInfo
        End Get
        Set(ByVal value As CRTDtmInit)
            m_DtmDeviceInfo = value
        End Set
    End Property

    ''' <summary>
    ''' The device business of the DTM.
    ''' </summary>
    Public Property DataModel() As IRTDataModel
        Get
            Return m_DataModel
        End Get
        Set(ByVal value As IRTDataModel)
            ' CRTCommunicator.Connect asks this object for a new communication protocol on every
            ' connect, so it must be set before the first device access.
            m_DataModel = value
        End Set
    End Property

    Public Property DtmInterface() As CRTDtmInterface
        Get
            Return m_DtmInterface
        End Get
        Set(ByVal value As CRTDtmInterface)
            ' Given to the frame as the receiver of communication events on each connect request.
            m_DtmInterface = value
        End Set
    End Property

#End Region

#Region "Settings"

    Public Property SystemTag() As String
        Get
            Return m_strSystemTag
        End Get
        Set(ByVal value As String)
            m_strSystemTag = value
        End Set
    End Property

    Public Property SystemGuiLabel() As String
        Get
            Return m_strSystemGuiLabel
        End Get
        Set(ByVal value As String)
            m_strSystemGuiLabel = value
        End Set
    End Property

    Public Property CurrentLanguageId() As Integer
        Get
            Return m_nCurrentLanguageId
        End Get
        Set(ByVal value As Integer)
            m_nCurrentLanguageId = value
        End Set
    End Property

    Public Property PrivateDialogEnabled() As Boolean
        Get
            Return m_bPrivateDialogEnabled
        End Get
        Set(ByVal value As Boolean)
            m_bPrivateDialogEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' True: a save requested during PrepareToRelease is awaited before the release goes on.
    ''' </summary>
    Public Property AsyncSaveBehavior() As Boolean
        Get
            ' False until set.
            Return m_bAsyncSaveBehavior
        End Get
        Set(ByVal value As Boolean)
            m_bAsyncSaveBehavior = value
        End Set
    End Property

    Public Property AcceptCommRequestWhileGoingOffline() As Boolean
        Get
            Return m_bAcceptCommRequestWhileGoingOffline
        End Get
        Set(ByVal value As Boolean)
            m_bAcceptCommRequestWhileGoingOffline = value
        End Set
    End Property

#End Region

#Region "Messages"

    ''' <summary>
    ''' Traces the message and passes it to the frame.
    ''' </summary>
    Public Sub LogErrorMessage(ByVal aMessage As String)
        ' Traced at Critical first. The frame only gets the text when its container implements
        ' IDtmEvents.
        m_Tracer.ReportMessage(aMessage, ITracer.RTSeverity.Critical)
        m_FDTContainer.OnErrorMessage(m_strSystemTag, aMessage)
    End Sub

    ''' <summary>
    ''' Returns the text of a runtime message from the runtime dictionary, or the key itself.
    ''' </summary>
    Public Function GetRuntimeDictionaryMessage(ByVal aKey As String) As String
        Dim text As String = m_Translator.GetText(aKey, CRTTranslator.RUNTIME_CATEGORY)
        ' Only a missing entry (Nothing) falls back to the key; an empty translation is returned
        ' as it is. Example: an unknown key "X" returns "X".
        If text Is Nothing Then
            Return aKey
        End If
        Return text
    End Function

#End Region

#Region "Shared helpers"

    ''' <summary>
    ''' Compares two GUIDs given as strings, whatever their case and braces.
    ''' </summary>
    Public Shared Function GuidStringsMatch(ByVal aGuid1 As String, ByVal aGuid2 As String) As Boolean
        Dim guid1, guid2 As Guid
        ' Both strings must parse as GUIDs. Example: "{0A...}" and "0a..." with the same digits
        ' match because the parsed values compare equal.
        If Guid.TryParse(aGuid1, guid1) AndAlso Guid.TryParse(aGuid2, guid2) Then
            Return guid1 = guid2
        End If
        ' If either string is not a GUID, a case-insensitive string compare decides, and braces
        ' then count as characters.
        Return String.Compare(aGuid1, aGuid2, True) = 0
    End Function

    ''' <summary>
    ''' Returns a new invoke id, unique within this process.
    ''' </summary>
    Public Shared Function CreateInvokeId() As String
        ' Interlocked keeps the counter correct across threads. Ids run "RT1", "RT2" and so on,
        ' and wrap to negative numbers after Integer.MaxValue.
        Return "RT" & Threading.Interlocked.Increment(m_nInvokeIdCounter).ToString()
    End Function

#End Region

End Class

''' <summary>
''' The frame side seen by the runtime: the container, the events sent to it and the tasks that
''' a release waits for.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTFDTContainer

    Private m_RTContext As CRTContext
    Private m_FdtContainer As Jigfdt.Fdt100.IFdtContainer
    ''' <summary>
    ''' Used until the frame's version is assigned.
    ''' </summary>
    Private m_FrameFdtVersion As CRTFdtVersionInfo.FdtVersion = CRTFdtVersionInfo.DefaultFdtVersion
    ''' <summary>
    ''' CRTCommunicator.ShutdownCommunication adds its release task here and finishes it when the
    ''' frame confirms the disconnect.
    ''' </summary>
    Private m_ReleaseCommTasks As New CRTTaskList()
    Private m_AppClosedTasks As New CRTTaskList()
    ''' <summary>
    ''' Open user dialogs, changed only through Interlocked in BeginUserDialog and EndUserDialog.
    ''' </summary>
    Private m_nUserDialogs As Integer = 0

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    Public Property FdtContainer() As Jigfdt.Fdt100.IFdtContainer
        Get
            Return m_FdtContainer
        End Get
        Set(ByVal value As Jigfdt.Fdt100.IFdtContainer)
            m_FdtContainer = value
        End Set
    End Property

    Public Property FrameFdtVersion() As CRTFdtVersionInfo.FdtVersion
        Get
            Return m_FrameFdtVersion
        End Get
        Set(ByVal value As CRTFdtVersionInfo.FdtVersion)
            m_FrameFdtVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Device accesses that a release of the communication waits for.
    ''' </summary>
    Public ReadOnly Property ReleaseCommTasks() As CRTTaskList
        Get
            Return m_ReleaseCommTasks
        End Get
    End Property

    ''' <summary>
    ''' GUI actions and functions that a release or delete waits for.
    ''' </summary>
    Public ReadOnly Property AppClosedTasks() As CRTTaskList
        Get
            Return m_AppClosedTasks
        End Get
    End Property

    ''' <summary>
    ''' True while a user dialog of the DTM is open.
    ''' </summary>
    Public ReadOnly Property IsUserDialogInvoked() As Boolean
        Get
            ' Any count above zero means a dialog is open. Calls to Begin and End must pair up, or
            ' the count drifts.
            Return m_nUserDialogs > 0
        End Get
    End Property

    Public Sub BeginUserDialog()
        Threading.Interlocked.Increment(m_nUserDialogs)
    End Sub

    Public Sub EndUserDialog()
        Threading.Interlocked.Decrement(m_nUserDialogs)
    End Sub

    Private ReadOnly Property Events() As Jigfdt.Fdt100.IDtmEvents
        Get
            ' Nothing when no container is set or it lacks IDtmEvents; every forwarding method
            ' below then does nothing.
            Return TryCast(m_FdtContainer, Jigfdt.Fdt100.IDtmEvents)
        End Get
    End Property

    Public Function LockDataSet(ByVal aSystemTag As String) As Boolean
        ' False when no container is set, without asking the frame.
        Return m_FdtContainer IsNot Nothing AndAlso m_FdtContainer.LockDataSet(aSystemTag)
    End Function

    Public Function UnlockDataSet(ByVal aSystemTag As String) As Boolean
        Return m_FdtContainer IsNot Nothing AndAlso m_FdtContainer.UnlockDataSet(aSystemTag)
    End Function

    Public Function SaveRequest(ByVal aSystemTag As String) As Boolean
        ' False when the container cannot receive events.
        Return Events IsNot Nothing AndAlso Events.SaveRequest(aSystemTag)
    End Function

    Public Sub OnStateChanged(ByVal aSystemTag As String, ByVal aStateChange As String)
        ' A separate cast, because only containers implementing IDtmEvents2 receive state changes.
        Dim events2 As Jigfdt.Fdt100.IDtmEvents2 = TryCast(m_FdtContainer, Jigfdt.Fdt100.IDtmEvents2)
        If events2 IsNot Nothing Then events2.OnStateChanged(aSystemTag, aStateChange)
    End Sub

    Public Sub OnOnlineStateChanged(ByVal aSystemTag As String, ByVal abOnline As Boolean)
        If Events IsNot Nothing Then Events.OnOnlineStateChanged(aSystemTag, abOnline)
    End Sub

    Public Sub OnParameterChanged(ByVal aSystemTag As String, ByVal aParameter As String)
        If Events IsNot Nothing Then Events.OnParameterChanged(aSystemTag, aParameter)
    End Sub

    Public Sub OnPreparedToRelease(ByVal aSystemTag As String)
        If Events IsNot Nothing Then Events.OnPreparedToRelease(aSystemTag)
    End Sub

    Public Sub OnPreparedToReleaseCommunication(ByVal aSystemTag As String)
        If Events IsNot Nothing Then Events.OnPreparedToReleaseCommunication(aSystemTag)
    End Sub

    Public Sub OnErrorMessage(ByVal aSystemTag As String, ByVal aMessage As String)
        If Events IsNot Nothing Then Events.OnErrorMessage(aSystemTag, aMessage)
    End Sub

    Public Sub OnFunctionChanged(ByVal aSystemTag As String)
        If Events IsNot Nothing Then Events.OnFunctionChanged(aSystemTag)
    End Sub

    Public Sub OnInvokedFunctionFinished(ByVal aInvokeId As String, ByVal aSystemTag As String, ByVal abSuccess As Boolean)
        If Events IsNot Nothing Then Events.OnInvokedFunctionFinished(aInvokeId, aSystemTag, abSuccess)
    End Sub

    Public Sub OnUploadFinished(ByVal aInvokeId As String, ByVal abSuccess As Boolean)
        If Events IsNot Nothing Then Events.OnUploadFinished(aInvokeId, abSuccess)
    End Sub

    Public Sub OnDownloadFinished(ByVal aInvokeId As String, ByVal abSuccess As Boolean)
        If Events IsNot Nothing Then Events.OnDownloadFinished(aInvokeId, abSuccess)
    End Sub

    Public Sub OnItemListResponse(ByVal aInvokeId As String, ByVal aResponse As String)
        If Events IsNot Nothing Then Events.OnItemListResponse(aInvokeId, aResponse)
    End Sub

    Public Sub OnReadResponse(ByVal aInvokeId As String, ByVal aResponse As String)
        If Events IsNot Nothing Then Events.OnReadResponse(aInvokeId, aResponse)
    End Sub

    Public Sub OnWriteResponse(ByVal aInvokeId As String, ByVal aResponse As String)
        If Events IsNot Nothing Then Events.OnWriteResponse(aInvokeId, aResponse)
    End Sub

End Class

''' <summary>
''' The user information that the frame passes with IDtm.Config.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTUserInformation

    ''' <summary>
    ''' Stays at no access until ReadXML reads a level.
    ''' </summary>
    Private m_UserLevel As Jigfdt.Fdt100.FdtUserLevel = Jigfdt.Fdt100.FdtUserLevel.fulNoAccess
    Private m_strUserName As String = ""

    Public ReadOnly Property UserLevel() As Jigfdt.Fdt100.FdtUserLevel
        Get
            Return m_UserLevel
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return m_strUserName
        End Get
    End Property

    ''' <summary>
    ''' Reads &lt;FDT&gt;&lt;UserInformation userLevel="planningEngineer" name="..."/&gt;&lt;/FDT&gt;.
    ''' The level is the FdtUserLevel name without its "ful" prefix, case ignored.
    ''' </summary>
    Public Function ReadXML(ByVal aXml As String, ByVal aRTContext As CRTContext) As Boolean
        ' The lambda fills this object's fields from the UserInformation node that ReadElement
        ' finds.
        Return aRTContext.XmlHelpers.ReadElement(aXml, "UserInformation", True, aRTContext, GetType(CRTUserInformation), _
                                                 Sub(node As XmlNode)
                                                     ' The level attribute is read with the last argument
                                                     ' True, the name attribute with False.
                                                     Dim level As String = aRTContext.XmlHelpers.ReadAttribute("userLevel", node, Nothing, True)
                                                     ' Case-insensitive parse of the prefixed name.
                                                     ' Example: "planningEngineer" becomes
                                                     ' "fulplanningEngineer" and matches the member
                                                     ' regardless of case. A value naming no member makes
                                                     ' Enum.Parse throw before the name is read.
                                                     m_UserLevel = CType([Enum].Parse(GetType(Jigfdt.Fdt100.FdtUserLevel), "ful" & level, True), Jigfdt.Fdt100.FdtUserLevel)
                                                     ' Read only after the level has parsed, so a bad
                                                     ' level leaves both fields as they were.
                                                     m_strUserName = aRTContext.XmlHelpers.ReadAttribute("name", node, Nothing, False)
                                                 End Sub)
    End Function

End Class
