Option Strict On
Option Explicit On 

Namespace Remoting
Public Interface IGUIObserver
    ''' <summary>
    ''' This is the context passed to RegisterGuiObserver and DeregisterGuiObserver. ccUnknown is 0.
    ''' </summary>
    Enum eControlingContext
        ccUnknown
        ccDataModel
        ccCommunication
        ccComplete
    End Enum

    ''' <summary>
    ''' Event codes are implicit positions starting at GuiInit = 0. Adding a member in the middle
    ''' renumbers every later code.
    ''' </summary>
    Enum GuiManEventType

        GuiInit 'GUI Initialisation: reset GUI
        GuiInitCompleted
        GuiEnable       'sensitive
        GuiDisable      'insensitive
        GuiLock         'read only
        GuiUnlock       'writeable
        GuiUnlockUserDialog 'writeable for UserDialogs
        GuiUnlockUserDialogRespLock 'UserDialogs Reset
        GuiAppropriateGuiLabelChanged    'ApproptiateGuiLabel changed
        GuiSelectNode
        GuiUpdateAll    'update all control (invisible and not sensitive included)
        GuiCloseAll     'close ActiveX-Controls, UserDialogs, PropertyBars
        GuiValidateData
        GuiExit
        GuiCyclicRefresh
        GuiUpdateStates

        '########## Reaktion auf Backoffice-Events auf DataModel ######################
        DataModelCreated
        DoWriteParameter
        FdtUploadStarted
        FdtUploadEnded
        FdtDownloadEnded
        DoneReadNodeParameter
        DoneWriteNodeParameter
        DoneWriteParameter
        '########## Reaktion auf Backoffice-Events auf Communication ##################
        SetCommunicationInProgressState
        SetCommunication
        SetConnectionState
        SetDataSourceState
        SetInstanceDataSet
        SetDeviceDiagnosisState
        SetUserLevel
        SetProcessProgress
        SetLanguage
        ActionUpdateGUI

        DataModelUpdate
        UpdateOfflineWarningArea
    End Enum

    'Key des Controls
    ReadOnly Property InvokeId() As String
    ReadOnly Property FunctionId() As String
    ''' <summary>
    ''' aEventParameter defaults to Nothing, so handlers must cope with a missing parameter for
    ''' events that carry none.
    ''' </summary>
    Function GUIEvent(ByVal aEvent As GuiManEventType, Optional ByVal aEventParameter As Object = Nothing) As Boolean
    Function Release() As Integer
End Interface
End Namespace
