Option Strict On
Option Explicit On

Imports MIDETRA.DTM.Global.Tracing

''' <summary>
''' Base of the FDT interface classes: holds the runtime context and the method tracer.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public MustInherit Class CRTInterfaceWrapper

    Protected Const INVALID_IN_FDT_CALL As String = "Call is not valid in the current FDT state"
    Protected Const INVALID_FDT_TRANSITION As String = "FDT state transition is not valid in the current FDT state"
    Protected Const INVALID_ARGUMENTS_IN_FDT_CALL As String = "Invalid arguments in FDT call"
    Protected Const NOTSUPPORTED_TRANSITION_FROM_ZOMBIE As String = "Transition from the zombie state is not supported by FDT; the DTM is restarted"
    Protected Const RELEASE_BLOCKED_BY_USERDIALOG As String = "Release is blocked by an open user dialog"
    Protected Const NO_PROPERTYBAG_LOADED As String = "No instance data loaded"

    Private m_RTContext As CRTContext

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    Public ReadOnly Property RTContext() As CRTContext
        Get
            Return m_RTContext
        End Get
    End Property

    Public ReadOnly Property Tracer() As CRTMethodTracer
        Get
            Return m_RTContext.Tracer
        End Get
    End Property

End Class

''' <summary>
''' The runtime's method tracer: CurrentMethod is the method that asks for it, the one that an
''' FDT interface method enters and reports as (the tracer's own CurrentMethod is the method
''' entered last, none before the first).
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTMethodTracer
    Inherits CMethodTracer

    Public Sub New(ByVal aTraceService As ITracer)
        MyBase.New(aTraceService)
    End Sub

    Public Shadows ReadOnly Property CurrentMethod() As Reflection.MethodBase
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
        Get
            Return New StackFrame(1).GetMethod()
        End Get
    End Property

End Class
