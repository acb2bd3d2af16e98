Imports System.Globalization

''' <summary>
''' The application environment that the DTM hands a private function: language, folder,
''' communication and tables as the test sets them; messages are recorded and answered with Answer.
''' </summary>
Public Class TestEnvironment
    Implements IAppEnvironment

    Public Property Communication As ICommunication Implements IAppEnvironment.Communication
    ''' <summary>
    ''' Defaults to English; tests set "de" to get German texts.
    ''' </summary>
    Public Property Language As String = "en" Implements IAppEnvironment.Language
    ''' <summary>
    ''' The translator test points this at a temporary folder that holds its dictionary file.
    ''' </summary>
    Public Property AppPath As String = AppDomain.CurrentDomain.BaseDirectory Implements IAppEnvironment.AppPath
    Public Property PrivateDialogEnabled As Boolean Implements IAppEnvironment.PrivateDialogEnabled
    Public Property CurrentAction As TCurrentAction Implements IAppEnvironment.CurrentAction
    ''' <summary>
    ''' GetRawTable indexes this dictionary, so asking for a table the test did not add throws
    ''' KeyNotFoundException.
    ''' </summary>
    Public ReadOnly Property RawTables As New Dictionary(Of String, String(,))
    ''' <summary>
    ''' Each message is recorded as "caption: message", the form the tests compare against.
    ''' </summary>
    Public ReadOnly Property Messages As New List(Of String)
    ''' <summary>
    ''' Returned for every message; buttons, icon and default button are ignored.
    ''' </summary>
    Public Property Answer As DialogResult = DialogResult.OK

    Public Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As MessageBoxButtons, ByVal a_Icon As MessageBoxIcon, ByVal a_defaultButton As MessageBoxDefaultButton) As DialogResult Implements IAppEnvironment.ShowMessage
        ' Nothing is shown, so tests never block on a message box.
        Messages.Add(a_strCaption & ": " & a_strMessage)
        Return Answer
    End Function

    Public Function GetRawTable(ByVal a_strTableName As String) As String(,) Implements IAppEnvironment.GetRawTable
        Return RawTables(a_strTableName)
    End Function

    ''' <summary>
    ''' The members below are auto properties with default values, or return Nothing, so code that
    ''' needs them gets nothing from this environment.
    ''' </summary>
    Public ReadOnly Property EventLog As LANTAVIA.Libraries.EventLog.IEventLog Implements IAppEnvironment.EventLog
    Public ReadOnly Property ApplicationRemoteControl As IApplicationRemoteControl Implements IAppEnvironment.ApplicationRemoteControl
    Public ReadOnly Property OperationPhase As TOperationPhase Implements IAppEnvironment.OperationPhase
    Public ReadOnly Property UserLevel As Integer Implements IAppEnvironment.UserLevel
    Public ReadOnly Property SystemTag As String Implements IAppEnvironment.SystemTag
    Public ReadOnly Property VersionInformationName As String Implements IAppEnvironment.VersionInformationName
    Public ReadOnly Property MainAssembly As Reflection.Assembly Implements IAppEnvironment.MainAssembly
    Public ReadOnly Property AppropriateGuiLabel As String Implements IAppEnvironment.AppropriateGuiLabel
    Public ReadOnly Property UserDataPath As String Implements IAppEnvironment.UserDataPath
    Public ReadOnly Property AppDataPath As String Implements IAppEnvironment.AppDataPath

    Public Function GetKeyEntryTable(ByVal aTableName As String) As CKeyEntryTable Implements IAppEnvironment.GetKeyEntryTable
        Return Nothing
    End Function
    Public Function GetDictionaryText(ByVal a_strKey As String) As String Implements IAppEnvironment.GetDictionaryText
        Return Nothing
    End Function
    Public Function GetConfigValue(ByVal aKey As String, ByVal aDefaultValue As Object) As Object Implements IAppEnvironment.GetConfigValue
        ' Returns the caller's own default, as if no configuration entry exists.
        Return aDefaultValue
    End Function
    Public Function GetPropertyStore(ByVal a_strName As String, ByVal a_bPersistent As Boolean) As IPropertyStore Implements IAppEnvironment.GetPropertyStore
        Return Nothing
    End Function
    Public Function GetObjectFromToken(ByVal a_strToken As String) As Object Implements IAppEnvironment.GetObjectFromToken
        Return Nothing
    End Function
    Public Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As TSeverity) Implements IAppEnvironment.TraceMessage
    End Sub
End Class

''' <summary>
''' A function argument: a value (numbers in invariant culture) under a communication item.
''' </summary>
Public Class TestArgument
    Implements IFunctionArgument

    ''' <summary>
    ''' The item and name are optional; an empty item gives the argument no communication item.
    ''' </summary>
    Public Sub New(ByVal a_Value As String, Optional ByVal a_Item As String = "", Optional ByVal a_Name As String = "")
        Value = a_Value
        CommunicationItem = a_Item
        Name = a_Name
    End Sub

    Public Property Value As String Implements IFunctionArgument.Value
    Public Property CommunicationItem As String Implements IFunctionArgument.CommunicationItem
    Public Property Name As String Implements IFunctionArgument.Name
    Public Property Unit As String = "" Implements IFunctionArgument.Unit
    Public Property Edit As String = "" Implements IFunctionArgument.Edit
    Public Property Conversion As String = "" Implements IFunctionArgument.Conversion
    Public Property RawDisplayList As String() = {} Implements IFunctionArgument.RawDisplayList
    Public Property [Class] As TArgumentClass Implements IFunctionArgument.Class
    Public Property ID As String = "" Implements IFunctionArgument.ID
    Public Property DefaultValue As String = "" Implements IFunctionArgument.DefaultValue
    Public Property ParameterFlags As TParameterFlags Implements IFunctionArgument.ParameterFlags
    Public Property TreeItemFlags As TTreeItemFlags Implements IFunctionArgument.TreeItemFlags

    Public Property IntValue As Integer Implements IFunctionArgument.IntValue
        Get
            ' CInt rounds the parsed number to the nearest integer, with halves going to the even
            ' one: "35" gives 35, "2.5" gives 2.
            Return CInt(DoubleValue)
        End Get
        Set(ByVal value As Integer)
            ' Writes invariant text, so the value reads back the same under any thread culture.
            Me.Value = value.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property

    Public ReadOnly Property DoubleValue As Double Implements IFunctionArgument.DoubleValue
        Get
            ' Parsing uses the invariant culture, so "0.255" reads as 0.255 everywhere; a value
            ' that is no number, such as "TT-1", throws FormatException.
            Return Double.Parse(Value, CultureInfo.InvariantCulture)
        End Get
    End Property
End Class

''' <summary>
''' The device behind ICommunication: reads answer the stored values, writes store them, and an
''' item listed in Failing answers with its response code. Answers come at once, or, while Hold
''' is set, when Release is called.
''' </summary>
Public Class TestCommunication
    Implements ICommunication

    ''' <summary>
    ''' The values that reads answer and writes replace; reading an item not stored here throws
    ''' KeyNotFoundException.
    ''' </summary>
    Public ReadOnly Property Store As New Dictionary(Of String, String)
    ''' <summary>
    ''' The response code for each item that fails; it is checked before Store, so a failing item
    ''' never reads or changes Store.
    ''' </summary>
    Public ReadOnly Property Failing As New Dictionary(Of String, Byte)
    Public Property Hold As Boolean
    ''' <summary>
    ''' Calls queued while Hold is set, replayed in request order by Release.
    ''' </summary>
    Private m_Held As New List(Of Action)

    Public Event ReadAsyncEvent As ReadAsyncEventHandler Implements ICommunication.ReadAsyncEvent
    Public Event WriteAsyncEvent As WriteAsyncEventHandler Implements ICommunication.WriteAsyncEvent
    Public Event ErrorAsyncEvent As ErrorAsyncEventHandler Implements ICommunication.ErrorAsyncEvent

    Public Sub Release()
        ' Hold is cleared first, so the replayed calls answer instead of queuing again.
        Hold = False
        ' The queue is copied and cleared before the replay, so a call made by an event handler
        ' during the replay does not change the list being run.
        Dim held As Action() = m_Held.ToArray()
        m_Held.Clear()
        For Each answer As Action In held
            answer()
        Next
    End Sub

    ''' <summary>
    ''' Answers come synchronously, one event for each item in order, before this call returns.
    ''' </summary>
    Public Sub readAsyncGroup(ByVal aItems() As String) Implements ICommunication.readAsyncGroup
        If Hold Then
            m_Held.Add(Sub() readAsyncGroup(aItems))
            Return
        End If
        For Each item As String In aItems
            If Failing.ContainsKey(item) Then
                ' A failing item raises an error event with no value and its code.
                RaiseEvent ErrorAsyncEvent(New TestItemEventArgs(item, Nothing, Failing(item)))
            Else
                RaiseEvent ReadAsyncEvent(New TestItemEventArgs(item, Store(item), Nothing))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Items and values pair by index; aValues needs at least as many entries as aItems.
    ''' </summary>
    Public Sub writeAsyncGroup(ByVal aItems() As String, ByVal aValues() As String) Implements ICommunication.writeAsyncGroup
        If Hold Then
            m_Held.Add(Sub() writeAsyncGroup(aItems, aValues))
            Return
        End If
        For i As Integer = 0 To aItems.Length - 1
            If Failing.ContainsKey(aItems(i)) Then
                RaiseEvent ErrorAsyncEvent(New TestItemEventArgs(aItems(i), Nothing, Failing(aItems(i))))
            Else
                ' The store is updated before the event, so a handler that reads back sees the new
                ' value.
                Store(aItems(i)) = aValues(i)
                RaiseEvent WriteAsyncEvent(New TestItemEventArgs(aItems(i), aValues(i), Nothing))
            End If
        Next
    End Sub

    Public Sub writeAsync(ByVal aItem As String, ByVal aValue As String) Implements ICommunication.writeAsync
        ' A single write is a group of one, so it follows the same Hold and Failing rules.
        writeAsyncGroup({aItem}, {aValue})
    End Sub

    Public Function openConnection(ByVal aValidateType As TValidateType) As Boolean Implements ICommunication.openConnection
        ' Connecting always succeeds; closing and aborting do nothing, and held calls stay queued.
        Return True
    End Function
    Public Sub closeConnection() Implements ICommunication.closeConnection
    End Sub
    Public Sub abortAllAsync() Implements ICommunication.abortAllAsync
    End Sub
    Public ReadOnly Property DeviceCommunicationStatus As TDeviceConnectionStatus Implements ICommunication.DeviceCommunicationStatus
End Class

Public Class TestItemEventArgs
    Implements IReadItemEventArgs

    ''' <summary>
    ''' A code of Nothing means success and leaves ResponseCode empty and ResponseCodeText "".
    ''' </summary>
    Public Sub New(ByVal a_Item As String, ByVal a_Value As String, ByVal a_ResponseCode As Byte?)
        Item = a_Item
        Value = a_Value
        If a_ResponseCode.HasValue Then
            ' A failure carries a one-byte code, the error class and a text such as "code 9".
            ResponseCode = {a_ResponseCode.Value}
            ResponseCodeClass = TResponseCodeClass.rcClassError
            ResponseCodeText = "code " & a_ResponseCode.Value
        End If
    End Sub

    Public ReadOnly Property Item As String Implements ICommunicationItemEventArgs.Item
    Public ReadOnly Property Value As String Implements IReadItemEventArgs.Value
    Public ReadOnly Property ResponseCode As Byte() = {} Implements ICommunicationItemEventArgs.ResponseCode
    Public ReadOnly Property ResponseCodeClass As TResponseCodeClass Implements ICommunicationItemEventArgs.ResponseCodeClass
    Public ReadOnly Property ResponseCodeText As String = "" Implements ICommunicationItemEventArgs.ResponseCodeText
End Class
