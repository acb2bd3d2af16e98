Namespace GUI
    ''' <summary>
    ''' The states of a wizard's progress bar: the start page and the pages after it.
    ''' </summary>
    Public Class CConst
        Public Const C_STATE_INIT As Integer = 0
        Public Const C_STATE_1 As Integer = 1
        Public Const C_STATE_2 As Integer = 2
    End Class
End Namespace
