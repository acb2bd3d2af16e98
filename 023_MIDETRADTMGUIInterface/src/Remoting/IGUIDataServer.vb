' Acts as the GUI's entry point to a data server. It registers observers per controlling context
' and hands out the mirror, communicator, data state and identification data. It also takes
' requests to open or close ActiveX controls, save, load from the device or terminate the GUI.
' StartSubServer returns a further IGUIDataServer for a named function.
Option Strict On
Option Explicit On

Namespace Remoting
''' <summary>
''' Funktions-Interface nach außen
''' </summary>
''' <remarks>
''' - Observer kann Zustand im Server wechseln
''' - Zugriff auf Informationen und Communicator
''' - Zugriff auf DataState und Mirror
''' </remarks>
Public Interface IGUIDataServer

    ReadOnly Property IsRemote() As Boolean

    Function StartSubServer(ByVal astrFunction As String) As IGUIDataServer

    ''' <summary>
    ''' Deregistration takes the same context argument as registration, and RegisteredGuiCount
    ''' reports the number of registered GUIs.
    ''' </summary>
    Function RegisterGuiObserver(ByVal anContext As IGUIObserver.eControlingContext, ByVal aGuiObserver As IGUIObserver) As Boolean
    Function DeregisterGuiObserver(ByVal anContext As IGUIObserver.eControlingContext, ByVal aGuiObserver As IGUIObserver) As Boolean
    ReadOnly Property RegisteredGuiCount() As Integer

    ReadOnly Property Mirror() As IGUIMirror
    Function GetLanguageText(ByVal astrKey As String) As String
    Function GetDictionaryTexts(ByVal astrDictionary As String, ByVal astrKeys() As String) As String()
    Function GetTableEntries(ByVal astrTableName As String, Optional ByVal isSilentError As Boolean = False) As Hashtable
    Function GetMainTableEntries() As Hashtable
    Function GetHelpMenuEntries() As Hashtable
    ReadOnly Property ApplicationData() As IGUIApplicationArea
    ReadOnly Property IdentificationData() As IGUIIdentificationData
    Function IsDeviceDataSource() As Boolean

    #Region "Data / Devie State"
    ReadOnly Property DataState() As IGUIDataState
    ReadOnly Property DeviceState() As Integer
    #End Region

    Function GetFunctionCall(ByVal astrFunctionCall As String) As IGUIFunctionCall
    ReadOnly Property Communicator() As IGUICommunicator

    ''' <summary>
    ''' Takes a flag of the kind IsDeviceDataSource reports, together with the invoke id of the GUI
    ''' being terminated.
    ''' </summary>
    Function OnTerminateGUI(ByVal abIsDeviceDataSource As Boolean, ByVal astrInvokeId As String) As Boolean

    Function DoSaveRequest() As Boolean
    Function CloseActiveXControlRequest(ByVal astrInvokeId As String) As Boolean
    Function OpenActiveXControlRequest(ByVal aFunctionId As String, ByVal aNodeId As String) As Boolean

    ReadOnly Property OfflineParameters_Data() As IGUIOfflineParametersWarningData

    Function LoadAllFromDevice() As Boolean

    Sub UpdateOfflineWarningArea()
End Interface
End Namespace
