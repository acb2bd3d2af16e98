''' <summary>
''' Answers the modal dialogs that a screen opens: the dialog's own message loop runs the timer.
''' </summary>
Friend Module DialogDriver

    ''' <summary>
    ''' Runs a_Action on the next modal dialog that opens; disposing the timer that it returns stops waiting.
    ''' </summary>
    Public Function WhenDialogOpens(ByVal a_Action As Action(Of Form)) As Timer
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal)
                                   If dialog Is Nothing Then Return
                                   timer.Dispose()
                                   a_Action(dialog)
                               End Sub
        timer.Start()
        Return timer
    End Function

    ''' <summary>
    ''' Answers the next file dialog with the file.
    ''' </summary>
    Public Sub ChooseFile(ByVal a_FileName As String)
        WhenDialogOpens(Sub(dialog)
                            dialog.Controls.OfType(Of ComboBox)().Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = a_FileName
                            dialog.AcceptButton.PerformClick()
                        End Sub)
    End Sub

    ''' <summary>
    ''' Clicks the button, on its tab page if it has one.
    ''' </summary>
    Public Sub Click(ByVal a_Form As Control, ByVal a_Button As String)
        Dim button As Button = CType(a_Form.Controls.Find(a_Button, True)(0), Button)
        If TypeOf button.Parent Is TabPage Then CType(button.Parent.Parent, TabControl).SelectedTab = CType(button.Parent, TabPage)
        button.PerformClick()
    End Sub

    ''' <summary>
    ''' The texts of one column of a grid's data rows.
    ''' </summary>
    Public Function GridColumn(ByVal a_Form As Control, ByVal a_Grid As String, ByVal a_Column As Integer) As String()
        Dim grid As DataGridView = CType(a_Form.Controls.Find(a_Grid, True)(0), DataGridView)
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(a_Column).Value)).ToArray()
    End Function
End Module
