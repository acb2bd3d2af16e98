Imports System.IO
Imports Xunit
Imports JALDETO.MaintenanceWindow
Imports JALDETO.MaintenanceWindow.MMaintenanceWindowEnums

Public Class MaintenanceWindowTests

    <Fact>
    Public Sub ListsTheReferencesLogsTheTrafficAndSavesAndLoadsIt()
        ' The saved log goes to a unique temporary file so that parallel or repeated runs don't
        ' collide.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        ' The application folder holds a gacutil.exe that lists one assembly, with no ngen cache section, as newer
        ' versions of the tool print.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        System.IO.File.WriteAllText(Path.Combine(folder, "gacutil.exe"), "#!/bin/sh" & vbLf & "printf 'The Global Assembly Cache contains the following assemblies:\r\n  Accessibility, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a\r\n\r\nNumber of items = 1\r\n'" & vbLf)
        ' The script only runs once it is executable; WaitForExit makes sure the mode is set
        ' before the window starts the tool.
        Process.Start("chmod", "+x " & Path.Combine(folder, "gacutil.exe")).WaitForExit()
        Using wnd As New CMaintenanceWnd
            wnd.Init("Vendor = Test", folder)
            wnd.Show()
            Assert.Contains("DtmLib", GridColumn(wnd, "fg_References", 0))

            Dim errorBox As String = Nothing
            ' An error box opened by the GAC query would be recorded and closed; disposing the
            ' timer after the click stops it from answering a later dialog.
            Using WhenDialogOpens(Sub(box)
                                      errorBox = box.Text
                                      box.Close()
                                  End Sub)
                Click(wnd, "btnGetGACInfo")
            End Using
            Assert.Null(errorBox)
            ' Only the assembly name is listed in column 0, one row for the one assembly the
            ' script prints.
            Assert.Equal({"Accessibility"}, GridColumn(wnd, "fg_GAC", 0))

            wnd.DisplayInfo(MaintenanceMsgSender.mmsOnConnectResponse, "connected")
            wnd.DisplayInfo(MaintenanceMsgSender.mmsTransactionRequest, "request")
            wnd.DisplayInfo(MaintenanceMsgSender.mmsOnTransactionResponse, "response")
            wnd.DisplayInfo(MaintenanceMsgSender.mmsOnAbort, "aborted")
            ' The transaction request is not logged, so the grid holds three rows; column 2 holds
            ' the sender's name and column 3 the text.
            Assert.Equal({"OnConnectResponse", "OnTransactionResponse", "OnAbort"}, GridColumn(wnd, "fg1", 2))

            ' The answer is armed before the click, because the click blocks in the modal file
            ' dialog until the timer answers it.
            ChooseFile(file)
            Click(wnd, "btnSaveFile")
            Click(wnd, "btnClear")
            Assert.Empty(GridColumn(wnd, "fg1", 2))

            ChooseFile(file)
            Click(wnd, "btnLoadFile")
            ' Loading brings back the texts of the three logged rows, and the reference list is
            ' still filled.
            Assert.Equal({"connected", "response", "aborted"}, GridColumn(wnd, "fg1", 3))
            Assert.Contains("DtmLib", GridColumn(wnd, "fg_References", 0))
            ' Only an external close request actually closes the window; a user close is refused,
            ' as the next test shows.
            wnd.ExternalCloseRequest()
        End Using
        System.IO.File.Delete(file)
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub RefusesAUserClose()
        Using wnd As New CMaintenanceWnd
            wnd.Show()
            Dim caption As String = Nothing
            ' Records the caption of the refusal box and closes it, so that Close can return.
            WhenDialogOpens(Sub(box)
                                caption = box.Text
                                box.Close()
                            End Sub)
            wnd.Close()
            Assert.Equal("Closing denied", caption)
            ' The refused close leaves the window shown.
            Assert.True(wnd.Visible)

            wnd.ExternalCloseRequest()
            Assert.False(wnd.Visible)
        End Using
    End Sub
End Class
