Option Strict On
Option Explicit On

Imports Jigfdt.Fdt100

''' <summary>
''' The ActiveX user interface of a DTM, as the frame opens it for a function (the type that
''' IDtmActiveXInformation names): Init binds it to the DTM and the function call,
''' PrepareToRelease asks it to close.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTActiveXInterface
    Inherits System.Windows.Forms.UserControl
    Implements IDtmActiveXControl

    Private m_RTContext As CRTContext
    Private m_FunctionCall As CRTFunctionCall

    ''' <summary>
    ''' The context of the DTM that opened the control; Nothing before Init.
    ''' </summary>
    Public ReadOnly Property RTContext() As CRTContext
        Get
            Return m_RTContext
        End Get
    End Property

    Public ReadOnly Property FunctionCall() As CRTFunctionCall
        Get
            Return m_FunctionCall
        End Get
    End Property

    ''' <summary>
    ''' False for a DTM of another runtime or an unreadable function call.
    ''' </summary>
    Protected Overridable Function IDtmActiveXControl_Init(ByVal dtm As IDtm, ByVal functionCall As String) As Boolean Implements IDtmActiveXControl.Init
        Dim dtmInterface As CRTDtmInterface = TryCast(dtm, CRTDtmInterface)
        If dtmInterface Is Nothing Then Return False
        Dim functionCallObj As New CRTFunctionCall()
        If Not functionCallObj.ReadXML(functionCall, dtmInterface.RTContext) Then Return False
        m_RTContext = dtmInterface.RTContext
        m_FunctionCall = functionCallObj
        Return True
    End Function

    Protected Overridable Function IDtmActiveXControl_PrepareToRelease() As Boolean Implements IDtmActiveXControl.PrepareToRelease
        Return True
    End Function

End Class
