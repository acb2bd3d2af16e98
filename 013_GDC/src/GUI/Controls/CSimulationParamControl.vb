' Wraps a parameter editor and a simulation button into one control, and carries a simulation
' command, a caption, a continuous flag and an arguments ID for its owner to read. Both child
' events are raised again with this wrapper as the sender. A listener shared by several such
' controls can therefore tell which one fired and read its SimCmd or ArgsId.
Imports JALDETO.GUI.Controls

Namespace GUI.Controls
Partial Public Class CSimulationParamControl

#Region "Private members"

    Private mySimCmd As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
    Private myUserDefinedCaption As String
    Private myContinuously As Boolean
    Private myArgsID As Integer

#End Region

#Region "Properties"

    Friend Property ArgsId() As Integer
        Get
            Return myArgsID
        End Get
        Set(ByVal Value As Integer)
            myArgsID = Value
        End Set
    End Property

    Friend Property UserDefinedCaption() As String
        Get
            Return myUserDefinedCaption
        End Get
        Set(ByVal value As String)
            myUserDefinedCaption = value
        End Set
    End Property

    Friend Property Continuously() As Boolean
        Get
            Return myContinuously
        End Get
        Set(ByVal value As Boolean)
            myContinuously = value
        End Set
    End Property

    ''' <summary>
    ''' The setter replaces the child control itself. Because the handler below uses Handles, VB
    ''' moves the DataChangedByUser subscription to the new control, and assigning Nothing detaches
    ''' it.
    ''' </summary>
    Friend Property ParamCtr() As JALDETO.GUI.Controls.CParameterControl
        Get
            Return CParameterControl
        End Get
        Set(ByVal Value As JALDETO.GUI.Controls.CParameterControl)
            CParameterControl = Value
        End Set
    End Property

    ''' <summary>
    ''' As with ParamCtr, assigning a new button moves the Click handler to that button.
    ''' </summary>
    Friend Property SimButton() As JALDETO.GUI.Controls.CJaldetoButton
        Get
            Return SimulationButton
        End Get
        Set(ByVal Value As JALDETO.GUI.Controls.CJaldetoButton)
            SimulationButton = Value
        End Set
    End Property

    Friend Property SimCmd() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Get
            Return mySimCmd
        End Get
        Set(ByVal Value As MIDETRA.DTM.PrivateFunctions.IFunctionArgument)
            mySimCmd = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Raised on each click of the simulation button; the argument is this wrapper, not the button.
    ''' </summary>
    Friend Event KeyPressed(ByVal a_sender As CSimulationParamControl)
    Friend Event DataChangedByUser(ByVal a_sender As CSimulationParamControl)

    Private Sub SimulationButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimulationButton.Click
        RaiseEvent KeyPressed(Me)
    End Sub

    ''' <summary>
    ''' Forwards edits reported by the parameter editor so owners subscribe once to the wrapper, not
    ''' to each inner editor.
    ''' </summary>
    Private Sub CParameterControl_DataChangedByUser(ByVal Sender As JALDETO.GUI.Controls.CParameterControl) Handles CParameterControl.DataChangedByUser
        RaiseEvent DataChangedByUser(Me)
    End Sub

End Class
End Namespace
