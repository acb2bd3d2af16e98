Imports Jigfdt.Fdt100
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.PrivateFunctions

Namespace GUI

    ''' <summary>
    ''' The ActiveX user interface of a DTM: it shows the function that the frame opens, i.e. the
    ''' control that the function's linked private method returns, and hands the control's data
    ''' back to the DTM when it changes and when the frame closes it.
    ''' </summary>
    Public Class CJaldetoActiveXInterface
        Inherits CRTActiveXInterface

        Private m_FunctionGUI As IExternGUIControl
        Private m_Arguments As IFunctionArgument()
        Private m_Environment As IAppEnvironment

        Protected Overrides Function IDtmActiveXControl_Init(ByVal dtm As IDtm, ByVal functionCall As String) As Boolean
            If Not MyBase.IDtmActiveXControl_Init(dtm, functionCall) Then Return False
            Return OpenFunction(Me.FunctionCall.FunctionId)
        End Function

        ''' <summary>
        ''' False when the function has no linked method, the method fails or returns no control.
        ''' </summary>
        Private Function OpenFunction(ByVal aFunctionId As String) As Boolean
            Try
                m_FunctionGUI = TryCast(RTContext.FunctionMan.InvokeLinkFunction(aFunctionId, m_Arguments, m_Environment), IExternGUIControl)
            Catch ex As Exception
                RTContext.Tracer.ReportException(ex)
                Return False
            End Try
            If m_FunctionGUI Is Nothing Then Return False
            AddHandler m_FunctionGUI.updateDataEvent, AddressOf FunctionGUI_UpdateData
            AddHandler m_FunctionGUI.OpenDTMFunctionNodeRequestedEvent, AddressOf FunctionGUI_OpenFunction
            m_FunctionGUI.ExternControl.Dock = DockStyle.Fill
            Controls.Add(m_FunctionGUI.ExternControl)
            m_FunctionGUI.UpdateDataToExternalControl(m_Arguments, m_Environment)
            Return True
        End Function

        Private Sub FunctionGUI_UpdateData(ByVal sender As Object, ByVal e As EventArgs)
            m_FunctionGUI.UpdateDataFromExternalControl(m_Arguments, m_Environment)
        End Sub

        ''' <summary>
        ''' The shown function asks for another one: it is closed and the other one shown instead.
        ''' </summary>
        Private Sub FunctionGUI_OpenFunction(ByVal sender As Object, ByVal e As OpenDTMFunctionNodeRequestedEventArgs)
            If IDtmActiveXControl_PrepareToRelease() Then
                OpenFunction(e.FunctionId)
            End If
        End Sub

        ''' <summary>
        ''' The shown function may refuse to close; else its data goes back to the DTM.
        ''' </summary>
        Protected Overrides Function IDtmActiveXControl_PrepareToRelease() As Boolean
            If m_FunctionGUI Is Nothing Then Return True
            If Not m_FunctionGUI.Close() Then Return False
            m_FunctionGUI.UpdateDataFromExternalControl(m_Arguments, m_Environment)
            RemoveHandler m_FunctionGUI.updateDataEvent, AddressOf FunctionGUI_UpdateData
            RemoveHandler m_FunctionGUI.OpenDTMFunctionNodeRequestedEvent, AddressOf FunctionGUI_OpenFunction
            Controls.Remove(m_FunctionGUI.ExternControl)
            m_FunctionGUI = Nothing
            Return True
        End Function

    End Class

End Namespace
