Option Strict On
Option Explicit On

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.PrivateFunctions

''' <summary>
''' The runtime context of a device DTM. Its settings come from DTMConfig.xml in the
''' installation folder (sections Trace, FDT, GUI, Model with their entries, see
''' DtmConfigEntries); a missing file or entry gives the default.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmContext
    Inherits CRTContext

    Public Const CONFIG_FILE_NAME As String = "DTMConfig.xml"

    Private m_ConfigFile As New CConfigFile()

    Public Overrides Sub Initialize(ByVal aAppPath As String)
        MyBase.Initialize(aAppPath)
        Dim configFileName As String = IO.Path.Combine(XmlHelpers.AppPath, CONFIG_FILE_NAME)
        If IO.File.Exists(configFileName) Then
            m_ConfigFile.LoadConfiguration(configFileName)
        End If
        Tracer.TraceService = New CTraceService(CType(GetConfigValue(DtmConfigEntries.TRACE_DESTINATION_KEY, DtmConfigEntries.TRACE_DESTINATION_DEF), CTraceService.TraceDestination), _
                                                CType(GetConfigValue(DtmConfigEntries.TRACE_LEVEL_KEY, DtmConfigEntries.TRACE_LEVEL_DEF), ITracer.RTSeverity))
        Tracer.MaxArgumentLength = CInt(GetConfigValue(DtmConfigEntries.TRACE_MAX_ARGUMENT_LENGTH_KEY, DtmConfigEntries.TRACE_MAX_ARGUMENT_LENGTH_DEF))
        AsyncSaveBehavior = CBool(GetConfigValue(DtmConfigEntries.FDT_ASYNC_SAVE_BEHAVIOR_KEY, DtmConfigEntries.FDT_ASYNC_SAVE_BEHAVIOR_DEF))
        AcceptCommRequestWhileGoingOffline = CBool(GetConfigValue(DtmConfigEntries.FDT_ACCEPT_COMM_REQUEST_WHILE_GOING_OFFLINE_KEY, DtmConfigEntries.FDT_ACCEPT_COMM_REQUEST_WHILE_GOING_OFFLINE_DEF))
    End Sub

    ''' <summary>
    ''' The value of a "Section.Entry" key, converted to the type of the default (enums by name).
    ''' </summary>
    Public Function GetConfigValue(ByVal aKey As String, ByVal aDefaultValue As Object) As Object
        Dim separator As Integer = aKey.IndexOf("."c)
        Dim text As String = m_ConfigFile.GetValue(aKey.Substring(0, separator), aKey.Substring(separator + 1))
        If text Is Nothing OrElse aDefaultValue Is Nothing Then
            Return If(text, aDefaultValue)
        End If
        If aDefaultValue.GetType().IsEnum Then
            Return [Enum].Parse(aDefaultValue.GetType(), text, True)
        End If
        Return Convert.ChangeType(text, aDefaultValue.GetType(), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' One argument per parameter name of the data model, a constant for a text in quotes.
    ''' </summary>
    Public Overrides Function CreateFunctionArguments(ByVal aNames As String()) As IFunctionArgument()
        Dim parameters As IRTParameterList = DataModel.GetParameterList()
        Return Array.ConvertAll(aNames, Function(name As String) As IFunctionArgument
                                             If name.StartsWith("""") Then Return New CDtmConstantArgument(name.Trim(""""c))
                                             Dim parameter As CDtmParameter = CType(parameters.Lookup(name), CDtmParameter)
                                             If parameter Is Nothing Then Throw New ArgumentException(String.Format("Parameter '{0}' not found", name))
                                             Return New CDtmFunctionArgument(parameter)
                                         End Function)
    End Function

    ''' <summary>
    ''' An environment whose communication reads and writes the DTM's parameters; it has none
    ''' while the frame has not set the DTM's communication (the device is not connected).
    ''' </summary>
    Public Overrides Function CreateAppEnvironment() As IAppEnvironment
        Dim environment As New CDtmAppEnvironment(Me)
        If Communicator.FdtCommunication IsNot Nothing Then environment.SetCommunication(New CDtmCommunication(Me))
        environment.SetDatabaseProvider(New CDtmDatabaseProvider(Me))
        Return environment
    End Function

End Class

''' <summary>
''' The tables of the DTM's data (XMLData\DTMDataModel.xml) and its dictionary, as the
''' application environment hands them to a private function.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmDatabaseProvider
    Implements MIDETRA.DTM.Model.DataModel.IDatabaseProvider

    Private m_Context As CDtmContext

    Public Sub New(ByVal aContext As CDtmContext)
        m_Context = aContext
    End Sub

    Public Function GetTable(ByVal a_strTableName As String) As LANTAVIA.Libraries.VirtDatabase.CDatabaseTable Implements MIDETRA.DTM.Model.DataModel.IDatabaseProvider.GetTable
        Dim table As Data.DataTable = m_Context.DtmInformation.DataSet.Tables(a_strTableName)
        Return If(table Is Nothing, Nothing, New LANTAVIA.Libraries.VirtDatabase.CDatabaseTable(table))
    End Function

    Public Function GetKeyEntryTable(ByVal aTableName As String) As CKeyEntryTable Implements MIDETRA.DTM.Model.DataModel.IDatabaseProvider.GetKeyEntryTable
        Return Nothing
    End Function

    Public Function GetDictionaryText(ByVal a_strKey As String) As String Implements MIDETRA.DTM.Model.DataModel.IDatabaseProvider.GetDictionaryText
        Return m_Context.Translator.GetText(a_strKey, "DTMDataModel")
    End Function

End Class
