Imports System.IO
Imports Xunit
Imports JALDETO.MaintenanceWindow
Imports JALDETO.MaintenanceWindow.MMaintenanceWindowEnums

Public Class MaintenanceWindowTests

    <Fact>
    Public Sub ListsTheReferencesLogsTheTrafficAndSavesAndLoadsIt()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        Using wnd As New CMaintenanceWnd
            wnd.Init("Vendor = Test", AppDomain.CurrentDomain.BaseDirectory)
            wnd.Show()
            Assert.Contains("DtmLib", GridColumn(wnd, "fg_References", 0))

            wnd.DisplayInfo(MaintenanceMsgSender.mmsOnConnectResponse, "connected")
            wnd.DisplayInfo(MaintenanceMsgSender.mmsTransactionRequest, "request")
            wnd.DisplayInfo(MaintenanceMsgSender.mmsOnTransactionResponse, "response")
            wnd.DisplayInfo(MaintenanceMsgSender.mmsOnAbort, "aborted")
            Assert.Equal({"OnConnectResponse", "OnTransactionResponse", "OnAbort"}, GridColumn(wnd, "fg1", 2))

            ChooseFile(file)
            Click(wnd, "btnSaveFile")
            Click(wnd, "btnClear")
            Assert.Empty(GridColumn(wnd, "fg1", 2))

            ChooseFile(file)
            Click(wnd, "btnLoadFile")
            Assert.Equal({"connected", "response", "aborted"}, GridColumn(wnd, "fg1", 3))
            Assert.Contains("DtmLib", GridColumn(wnd, "fg_References", 0))
            wnd.ExternalCloseRequest()
        End Using
        System.IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub RefusesAUserClose()
        Using wnd As New CMaintenanceWnd
            wnd.Show()
            Dim caption As String = Nothing
            WhenDialogOpens(Sub(box)
                                caption = box.Text
                                box.Close()
                            End Sub)
            wnd.Close()
            Assert.Equal("Closing denied", caption)
            Assert.True(wnd.Visible)

            wnd.ExternalCloseRequest()
            Assert.False(wnd.Visible)
        End Using
    End Sub
End Class
