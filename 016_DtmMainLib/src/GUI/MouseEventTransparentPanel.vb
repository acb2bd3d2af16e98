' Panel that reports itself transparent to hit-testing, so Windows passes mouse input to the
' window beneath it, while other messages get normal handling.
Imports System.Windows.Forms

Namespace GUI
    Public Class MouseEventTransparentPanel
        Inherits Panel
        Protected Overrides Sub WndProc(ByRef m As Message)
            Const WM_NCHITTEST As Integer = &H84
            Const HTTRANSPARENT As Integer = -1
            If m.Msg = WM_NCHITTEST Then
                m.Result = New IntPtr(HTTRANSPARENT)
            Else
                MyBase.WndProc(m)
            End If
        End Sub

    End Class
End Namespace
