' Hosts a fading control container that fills the whole control. The container is created in the
' constructor after the designer components, so it must exist before GetPreferredSize is called.
' The business object is held only as an event source.
Imports CommonCtrls

Namespace Methods
Public Class CMeasuredValuesPresentation
    Private WithEvents m_BusinessObject As CMeasuredValuesBusiness
    Private WithEvents m_FadingControl As CFadingControlContainer

    Public Sub New(ByVal a_BusinessObject As CMeasuredValuesBusiness)
        MyBase.New()

        InitializeComponent()
        MyInitialize(a_BusinessObject)
    End Sub

    Private Sub MyInitialize(ByVal a_BusinessObject As CMeasuredValuesBusiness)
        m_BusinessObject = a_BusinessObject
        m_FadingControl = New CFadingControlContainer
        Me.Controls.Add(m_FadingControl)
        m_FadingControl.Dock = DockStyle.Fill
    End Sub


    ''' <summary>
    ''' The width is fixed at 1200 pixels and the proposed size is ignored, so only the height
    ''' follows the container's computed content.
    ''' </summary>
    Public Overrides Function GetPreferredSize(ByVal proposedSize As System.Drawing.Size) As System.Drawing.Size
        Return New Size(1200, m_FadingControl.ComputeHeight())
    End Function

    Public ReadOnly Property FadingControlContainer() As CFadingControlContainer
        Get
            Return m_FadingControl
        End Get
    End Property

End Class
End Namespace
