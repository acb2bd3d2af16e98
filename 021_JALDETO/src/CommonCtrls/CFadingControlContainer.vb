Namespace Global.CommonCtrls
    ''' <summary>
    ''' Holds controls one below the other, scrolling when they do not fit.
    ''' </summary>
    Public Class CFadingControlContainer
        Inherits System.Windows.Forms.FlowLayoutPanel

        Public Sub New()
            MyBase.New()
            FlowDirection = System.Windows.Forms.FlowDirection.TopDown
            WrapContents = False
            AutoScroll = True
        End Sub

        ''' <summary>
        ''' The height that shows all visible controls.
        ''' </summary>
        Public Function ComputeHeight() As Integer
            Dim height As Integer = Padding.Vertical
            For Each ctrl As Control In Controls
                If ctrl.Visible Then height += ctrl.Height + ctrl.Margin.Vertical
            Next
            Return height
        End Function
    End Class
End Namespace
