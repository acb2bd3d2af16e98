Option Strict On
Option Explicit On

''' <summary>
''' The device business of a DTM as the runtime calls it: parameters, channels, instance data
''' and the transfer of parameters to and from the device.
''' </summary>
Public Interface IRTDataModel
    Inherits IRTPersist

    ''' <summary>
    ''' Parameters that have a fixed meaning for the runtime; their names come from the _MAIN
    ''' table of the DTM (Type column).
    ''' </summary>
    Enum RTDeviceDataKey
        eBMCP
    End Enum

    ''' <summary>
    ''' Builds the parameters and channels of the device type.
    ''' </summary>
    Sub CreateDataModel(ByVal aDtmInit As CRTDtmInit)
    ''' <summary>
    ''' Sets the default values of a new data set.
    ''' </summary>
    Sub InitNew(ByVal aDtmInit As CRTDtmInit)
    Function GetChannelList() As IRTChannelList
    ''' <summary>
    ''' The parameters below aPath ("" for all), or those of the function call.
    ''' </summary>
    Function GetParameterList(Optional ByVal aPath As String = "", Optional ByVal aFunctionCall As CRTFunctionCall = Nothing) As IRTParameterList
    ''' <summary>
    ''' Sets a parameter from the text the frame passed; False when the value is refused.
    ''' </summary>
    Function SetParameterValue(ByVal aParameter As IRTParameter, ByVal aValue As String) As Boolean
    Function CreateCommProtocol() As Comm.CRTCommProtocol
    ''' <summary>
    ''' Reads (or, with abDownload, writes) the named parameters from (to) the device; aDone gets
    ''' the result. False when the transfer cannot start.
    ''' </summary>
    Function TransferParameters(ByVal aInvokeId As String, ByVal aNames As IList(Of String), ByVal abDownload As Boolean, ByVal aDone As CRTCommunicator.DTransactionsDone) As Boolean
    ''' <summary>
    ''' Reads the device's values of all parameters with the upload's commands into aValues (by
    ''' name), the data set unchanged; aDone gets the result. False when the reading cannot start.
    ''' </summary>
    Function ReadDeviceValues(ByVal aInvokeId As String, ByVal aValues As IDictionary(Of String, Object), ByVal aDone As CRTCommunicator.DTransactionsDone) As Boolean
    ''' <summary>
    ''' Starts the upload or download of the parameters below aPath; the frame gets
    ''' OnUploadFinished / OnDownloadFinished.
    ''' </summary>
    Function TriggerUpDownload(ByVal aInvokeId As String, ByVal aPath As String, ByVal abDownload As Boolean) As Boolean
    Function CancelUpDownload(ByVal aInvokeId As String) As Boolean

End Interface

''' <summary>
''' The state of the up- or download that the frame started.
''' </summary>
Public Interface IRTOnlineParameters

    Enum RTOnlineTransactionState
        ooaNone
        ooaUpload
        ooaDownload
    End Enum

    ReadOnly Property OnlineTransactionState() As RTOnlineTransactionState

End Interface

Public Interface IRTParameter
    ReadOnly Property Name() As String
    ReadOnly Property Label() As String
    ReadOnly Property Unit() As String
    ReadOnly Property DataType() As String
    Property Value() As Object
    ''' <summary>
    ''' The value as invariant text, as the FDT documents carry it.
    ''' </summary>
    ReadOnly Property ValueText() As String
End Interface

Public Interface IRTParameterList
    ReadOnly Property Count() As Integer
    ReadOnly Property Item(ByVal aIndex As Integer) As IRTParameter
    ''' <summary>
    ''' The parameter with the name, or Nothing.
    ''' </summary>
    Function Lookup(ByVal aName As String) As IRTParameter
End Interface

Public Interface IRTChannel
    Property Active() As Boolean
    ReadOnly Property ChannelId() As String
    ReadOnly Property ChannelElement() As CRTChannelElement
End Interface

Public Interface IRTChannelList
    ''' <summary>
    ''' The first channel, or Nothing.
    ''' </summary>
    Function First() As IRTChannel
    ''' <summary>
    ''' The channel after aChannel, or Nothing.
    ''' </summary>
    Function NextOf(ByVal aChannel As IRTChannel) As IRTChannel
End Interface

''' <summary>
''' The FDT description of a process channel.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTChannelElement

    Public Enum eDataType
        eDTUNSPECIFIED
        eDTBIT
        eDTUNSIGNED16
        eDTUNSIGNED32
        eDTINTEGER
        eDTFLOAT
        eDTBITSTRING
        eDTSTRING
        eDTTIME
        eDTBYTESTRING
        eDTUNSIGNED8
    End Enum

    Public Enum eSignalType
        eSTINPUT
        eSTOUTPUT
    End Enum

    ''' <summary>
    ''' The place of the channel in the Profibus process image.
    ''' </summary>
    Public Class CDpAddress
        Public Api As Integer
        Public Slot As Integer
        Public Index As Integer
        Public BitPosition As Integer
        Public BitLength As Integer
    End Class

    Public Name As String
    Public Index As Integer
    Public DataType As eDataType
    Public SignalType As eSignalType
    ''' <summary>
    ''' True while the frame has the channel assigned in its process image.
    ''' </summary>
    Public ProtectedByChannelAssignment As Boolean
    Public DpAddress As New CDpAddress()

End Class

''' <summary>
''' An FDT module element: one configured slot of a modular device.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTModuleElement

    Private m_DataModel As IRTDataModel

    Public Sub New(ByVal aDataModel As IRTDataModel)
        m_DataModel = aDataModel
    End Sub

    Public ReadOnly Property DataModel() As IRTDataModel
        Get
            Return m_DataModel
        End Get
    End Property

    Public Property Id As String
    Public Property Slot As String
    Public Property Name As String
    Public Property Descriptor As String
    Public Property ConfigurationData As String
    Public Property TypeId As String
    Public Property CrtChannelRefElements As CRTChannelRefElement()

End Class

''' <summary>
''' A reference from a module to one of its channels.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTChannelRefElement
    Public Property IdRef As String
End Class
