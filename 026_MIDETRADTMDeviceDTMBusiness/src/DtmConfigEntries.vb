' Declares configuration keys as dotted strings whose first part names a group (Trace, FDT, GUI or
' Model). Each _KEY constant is followed by a _DEF constant holding that entry's default, typed as
' the value must be: String, Integer, Boolean, or an enum for trace destination, trace severity
' and auto-save level. Because these are Const, their values are compiled into every referencing
' assembly, so a changed default reaches that code only after it is rebuilt.
Option Strict On
Option Explicit On

Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.DataServer

''' <summary>
''' Configuration entry keys and their default values.
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Module DtmConfigEntries
  Public Const TRACE_DESTINATION_KEY As String = "Trace.Destination"
  ''' <summary>
  ''' Enum-typed defaults name specific members: TraceDestination.None here, RTSeverity.Warning and
  ''' AutoSaveRequestLevels.None below. Removing or renaming any of those members breaks this module
  ''' at compile time.
  ''' </summary>
  Public Const TRACE_DESTINATION_DEF As CTraceService.TraceDestination = CTraceService.TraceDestination.None
  Public Const TRACE_LEVEL_KEY As String = "Trace.Level"
  Public Const TRACE_LEVEL_DEF As ITracer.RTSeverity = ITracer.RTSeverity.Warning
  Public Const TRACE_LOGNAME_KEY As String = "Trace.LogName"
  Public Const TRACE_LOGNAME_DEF As String = "DTMFramework"
  Public Const TRACE_ENSURED_LOGSIZE_IN_KB_KEY As String = "Trace.EnsuredLogSizeInKB"
  Public Const TRACE_ENSURED_LOGSIZE_IN_KB_DEF As Integer = 256
  Public Const TRACE_TRACE_DATAMODEL_ERRORS_KEY As String = "Trace.TraceDataModelErrors"
  Public Const TRACE_TRACE_DATAMODEL_ERRORS_DEF As Boolean = True
  Public Const TRACE_MAX_ARGUMENT_LENGTH_KEY As String = "Trace.MaxArgumentLength"
  Public Const TRACE_MAX_ARGUMENT_LENGTH_DEF As Integer = 750
  Public Const FDT_ASYNC_SAVE_BEHAVIOR_KEY As String = "FDT.AsyncSaveBehavior"
  Public Const FDT_ASYNC_SAVE_BEHAVIOR_DEF As Boolean = False
  Public Const FDT_AUTO_SAVE_REQUEST_KEY As String = "FDT.AutoSaveRequest"
  Public Const FDT_AUTO_SAVE_REQUEST_DEF As CDtmServer.AutoSaveRequestLevels = CDtmServer.AutoSaveRequestLevels.None
  Public Const FDT_COMMUNICATION_TIMEOUT_KEY As String = "FDT.CommunicationTimeout"
  Public Const FDT_COMMUNICATION_TIMEOUT_DEF As Integer = 60
  Public Const FDT_COMMUNICATION_PROCEED_ON_ERROR_KEY As String = "FDT.CommunicationProceedOnError"
  Public Const FDT_COMMUNICATION_PROCEED_ON_ERROR_DEF As Boolean = False
  Public Const FDT_TRANSIENT_AFTER_DATASET_STATE_CHANGE_KEY As String = "FDT.TransientAfterDataSetStateChange"
  Public Const FDT_TRANSIENT_AFTER_DATASET_STATE_CHANGE_DEF As Boolean = True
  Public Const FDT_ACCEPT_DEVICE_NULL_COMMUNICATION_KEY As String = "FDT.AcceptDeviceNullCommunication"
  Public Const FDT_ACCEPT_DEVICE_NULL_COMMUNICATION_DEF As Boolean = False
  Public Const FDT_ACCEPT_COMM_REQUEST_WHILE_GOING_OFFLINE_KEY As String = "FDT.AcceptCommRequestWhileGoingOffline"
  Public Const FDT_ACCEPT_COMM_REQUEST_WHILE_GOING_OFFLINE_DEF As Boolean = True
  Public Const GUI_ASYNC_BEHAVIOR_KEY As String = "GUI.AsyncBehavior"
  Public Const GUI_ASYNC_BEHAVIOR_DEF As Boolean = False
  Public Const GUI_SHOW_INVISIBLE_PARAMETER_KEY As String = "GUI.ShowInvisibleParameter"
  Public Const GUI_SHOW_INVISIBLE_PARAMETER_DEF As Boolean = False
  Public Const GUI_PRIVATE_MESSAGEBOX_KEY As String = "GUI.PrivateMessageBox"
  Public Const GUI_PRIVATE_MESSAGEBOX_DEF As Boolean = False
  Public Const MODEL_SUPPRESS_VALIDATION_KEY As String = "Model.SuppressValidation"
  Public Const MODEL_SUPPRESS_VALIDATION_DEF As Boolean = False
End Module
