Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports FdtFrame
Imports Jigfdt.Fdt100
Imports MIDETRA.DTM.DeviceDTM.Business
Imports Xunit

''' <summary>
''' Tests in one xUnit collection do not run in parallel, so these window-based tests run one after
''' another.
''' </summary>
<Collection("WinForms")>
Public Class HartDtmTests

    Private Shared Function ValueOf(ByVal aDtm As Object, ByVal aName As String) As String
        ' The helper reads the whole parameter set on every call, and returns an empty string when
        ' the name is absent.
        Return Regex.Match(CType(aDtm, IDtmParameter).GetParameters(""), "name=""" & aName & """[^>]* value=""([^""]*)""").Groups(1).Value
    End Function

    Private Shared Function Logged(ByVal aFrame As CFdtFrame, ByVal aEvent As String) As Boolean
        ' The predicate takes the same lock on Events each time it is checked, so it never reads
        ' the list while the frame is adding to it.
        Return WaitFor(Function()
                           SyncLock aFrame.Events
                               Return aFrame.Events.Contains(aEvent)
                           End SyncLock
                       End Function)
    End Function

    ''' <summary>
    ''' BitConverter gives the machine's byte order, and reversing it yields the big-endian Single
    ''' the device uses. For example, 250 becomes 43 7A 00 00.
    ''' </summary>
    Private Shared Function Float(ByVal aValue As Single) As Byte()
        Dim bytes As Byte() = BitConverter.GetBytes(aValue)
        Array.Reverse(bytes)
        Return bytes
    End Function

    <Fact>
    Public Sub Ha45d601DtmRunsFromTheFrame()
        Dim frame As New CFdtFrame()
        Dim device As HartDevice.CHartDevice = frame.Channel.Device
        device.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ha45d601.txt"))
        device.Commands(0) = New Byte() {254, 69, 214}
        ' The command 140 answer is nine bytes, with unit byte 33 and a Single at offsets 5 to 8.
        ' Copying 250 there makes the upload read a PV_URV of 250.
        device.Commands(140) = New Byte() {33, 0, 0, 0, 0, 0, 0, 0, 0}
        Array.Copy(Float(250), 0, device.Commands(140), 5, 4)
        ' The device answers command 141 with an eight-character padded tag, which the upload
        ' stores as "TT-101" without the padding.
        device.Commands(141) = Text.Encoding.ASCII.GetBytes("TT-101  ")
        Assert.True(frame.CreateDtm("ha45d601_1_00.CDtmMain"))
        ' The private function with a user interface, linked as the DTM data links one.
        Dim tables As Data.DataSet = CType(frame.Dtm, CDeviceDtm).RTContext.DtmInformation.DataSet
        ' A tree row and a link row are added before InitNew. They tie TAG_EDITOR to
        ' CTagEditor.Open in this assembly, with TAG as its argument.
        tables.Tables("D601_TREE").Rows.Add("TAG_EDITOR", "Tag", "Function", "L_TAG_EDITOR", "0")
        tables.Tables("LINK_FUNC").Rows.Add("L_TAG_EDITOR", "HartDtm.Tests.dll", "HartDtm.Tests.CTagEditor.Open", "TAG")
        Assert.True(frame.InitNew("ha45d601"))
        Assert.Equal("About MIDETRA DTM", CloseMessageBox(AddressOf frame.About))

        ' DEVICE_CHECK is an online-only function (DTM_FUNCTION_STATE 2 in _TREE).
        Assert.DoesNotContain("DEVICE_CHECK", frame.FunctionIds)
        ' Before Connect, DEVICE_CHECK is neither listed nor invokable.
        Assert.False(frame.InvokeFunction("DEVICE_CHECK"))
        Dim window As Form = frame.OpenFunction("TAG_EDITOR")
        Dim editor As TextBox = CType(window.Controls(0).Controls(0), TextBox)
        Assert.IsType(Of ha45d601_1_00.CDtmGUIControl)(window.Controls(0))
        ' The editor starts with the tag HA45D601. Closing the window writes the edited text back
        ' to TAG.
        Assert.Equal("HA45D601", editor.Text)
        editor.Text = "TT-100"
        window.Close()
        Assert.Equal("TT-100", ValueOf(frame.Dtm, "TAG"))

        Assert.True(frame.Connect())
        Assert.True(frame.Upload())
        ' The upload runs after Connect, reports online, and overwrites the edited TAG with the
        ' device's TT-101.
        Assert.True(Logged(frame, "Upload finished: True"))
        Assert.Contains("Online: True", frame.Events)
        Assert.Equal("250", ValueOf(frame.Dtm, "PV_URV"))
        Assert.Equal("TT-101", ValueOf(frame.Dtm, "TAG"))
        Assert.NotEqual("", ValueOf(frame.Dtm, "LAST_UPLOAD"))
        ' The DTM compares its data set with the device, leaving the data set as it is, and reads the device's status.
        Assert.Contains("<OnlineCompare result=""equal"" />", frame.Compare())
        ' Changing the device's Single to 300 makes the compare list PV_URV 300 as different,
        ' while the DTM keeps 250.
        Array.Copy(Float(300), 0, device.Commands(140), 5, 4)
        Assert.Contains("<OnlineCompare result=""different""><Variable name=""PV_URV"" value=""300"" /></OnlineCompare>", frame.Compare())
        Assert.Equal("250", ValueOf(frame.Dtm, "PV_URV"))
        ' Status &H40 is reported in decimal as 64. Once connected, DEVICE_CHECK is listed and can
        ' be invoked.
        device.Status = &H40
        Assert.Contains("<DeviceStatus value=""64"" />", frame.DeviceStatus())
        Assert.Contains("DEVICE_CHECK", frame.FunctionIds)
        Assert.True(frame.InvokeFunction("DEVICE_CHECK"))
        Assert.True(Logged(frame, "Function finished: True"))

        Assert.True(CType(frame.Dtm, IDtmParameter).SetParameters("", "<FDT><DtmParameter><Variable name=""PV_URV"" value=""80""/></DtmParameter></FDT>"))
        Assert.True(frame.Download())
        Assert.True(Logged(frame, "Download finished: True"))
        ' The download writes 80 into bytes 5 to 8 of command 140, so those bytes equal Float(80).
        Assert.Equal(Float(80), device.Commands(140).Skip(5).ToArray())
        ' The commands of the device functions (simulation, calibration, PB-counter reset, write protection, password) are not sent.
        Assert.DoesNotContain(device.Commands.Keys, Function(command) {143, 147, 149, 152, 154}.Contains(command))
        Assert.NotEqual("", ValueOf(frame.Dtm, "LAST_DOWNLOAD"))

        ' Saving to a temp file and loading it back must reproduce the parameter XML exactly.
        Dim file As String = IO.Path.GetTempFileName()
        Dim saved As String = CType(frame.Dtm, IDtmParameter).GetParameters("")
        frame.SaveData(file)
        Assert.True(frame.LoadData(file))
        Assert.Equal(saved, CType(frame.Dtm, IDtmParameter).GetParameters(""))
    End Sub

    <Fact>
    Public Sub Ha45B900DtmOf040RunsFromTheFrame()
        Dim frame As New CFdtFrame()
        frame.Channel.Device.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ha45B900.txt"))
        frame.Channel.Device.Commands(0) = New Byte() {254, 69, 185}
        ' The command 150 answer is a unit byte of 19 followed by the Single 12.5. The download
        ' later replaces the first byte with the new PV_UNIT of 17.
        frame.Channel.Device.Commands(150) = New Byte() {19}.Concat(Float(12.5)).ToArray()
        Assert.True(frame.Start("IPAQX530_HART_FDT12.DtmMain", "ha45B900"))
        Assert.Equal("Fabrikam DTM Version", CloseMessageBox(AddressOf frame.About))
        ' Opened before Connect, the function shows that the device is not connected.
        Dim session As Form = Nothing
        ' Opened before Connect, EDIT_SESSION_RESET shows a message box with empty text, and its
        ' first control is disabled.
        Assert.Equal("", CloseMessageBox(Sub() session = frame.OpenFunction("EDIT_SESSION_RESET")))
        Assert.False(session.Controls(0).Controls(0).Enabled)
        Assert.True(frame.Connect())
        Assert.True(frame.Upload())
        Assert.True(Logged(frame, "Upload finished: True"))
        Assert.Equal("12.5", ValueOf(frame.Dtm, "PV_URV"))
        Assert.True(CType(frame.Dtm, IDtmParameter).SetParameters("", "<FDT><DtmParameter><Variable name=""PV_UNIT"" value=""17""/></DtmParameter></FDT>"))
        ' The download sends no device-function command: not the edit session, write protection, the refused password,
        ' the conversion table's write of pairs or its refused delete.
        frame.Channel.Device.ResponseCodes(164) = 16
        frame.Channel.Device.ResponseCodes(136) = 9
        ' The download still succeeds with response code 16 for command 164 and 9 for command 136.
        ' Commands 161, 162 and 134 end up with no entries in the device.
        Assert.True(frame.Download())
        Assert.True(Logged(frame, "Download finished: True"))
        Assert.Equal(17, frame.Channel.Device.Commands(150)(0))
        Assert.False(frame.Channel.Device.Commands.ContainsKey(161) OrElse frame.Channel.Device.Commands.ContainsKey(162) OrElse frame.Channel.Device.Commands.ContainsKey(134))
    End Sub

    <Fact>
    Public Sub TracedDtmRunsFromTheFrameAndTracesTheFdtCalls()
        Dim output As New IO.StringWriter()
        Dim listener As New Diagnostics.TextWriterTraceListener(output)
        ' The listener is attached before the frame starts the DTM and removed in Finally, so the
        ' FDT calls made during startup and upload are captured.
        Trace.Listeners.Add(listener)
        Try
            Dim frame As New CFdtFrame()
            frame.Channel.Device.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ha45d601.txt"))
            Assert.True(frame.Start("HartDtm.Tests.CTracedDtm", "ha45d601"))
            Assert.True(frame.Connect() AndAlso frame.Upload())
            Assert.True(Logged(frame, "Upload finished: True"))
            Assert.Equal("HA45D601", ValueOf(frame.Dtm, "TAG"))
        Finally
            Trace.Listeners.Remove(listener)
        End Try
        ' Each string is matched as the start of an "entering method CRTDtmInterface." line, so an
        ' argument list is checked only up to its first name.
        For Each method As String In {"IPersistStreamInit_InitNew()", "IDtmInformation_GetInformation()", "IDtm_InitNew(deviceType=", "IDtm_GetFunctions(OperationState=", "IDtmOnlineParameter_UploadRequest(InvokeId=", "IDtmParameter_GetParameters(parameterPath="}
            Assert.Contains("entering method CRTDtmInterface." & method, output.ToString())
        Next
    End Sub

    <Fact>
    Public Sub MaintenanceWindowFollowsItsParameter()
        Dim frame As New CFdtFrame()
        frame.Channel.Device.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ha45d601.txt"))
        Assert.True(frame.Start("ha45d601_1_00.CDtmMain", "ha45d601"))
        Dim parameters As IDtmParameter = CType(frame.Dtm, IDtmParameter)
        ' MAINT_WND = 1 opens the maintenance window. Single requires exactly one open window of
        ' that type.
        parameters.SetParameters("", "<FDT><DtmParameter><Variable name=""MAINT_WND"" value=""1""/></DtmParameter></FDT>")
        Dim window As Form = Application.OpenForms.OfType(Of JALDETO.MaintenanceWindow.CMaintenanceWnd)().Single()
        Assert.True(window.Visible)
        ' The communication log takes the upload's responses on the window's thread.
        Dim log As DataGridView = CType(window.Controls.Find("fg1", True).Single(), DataGridView)
        Dim threads As New List(Of Threading.Thread)
        AddHandler log.RowsAdded, Sub() threads.Add(Threading.Thread.CurrentThread)
        Assert.True(frame.Connect() AndAlso frame.Upload())
        ' The check waits for more than ten log rows. Every row must have been added on the test
        ' thread, which owns the window.
        Assert.True(Logged(frame, "Upload finished: True") AndAlso WaitFor(Function() threads.Count > 10))
        Assert.All(threads, Sub(t) Assert.Same(Threading.Thread.CurrentThread, t))
        ' MAINT_WND = 0 hides the window rather than closing it, so the same form reports Visible
        ' as False.
        parameters.SetParameters("", "<FDT><DtmParameter><Variable name=""MAINT_WND"" value=""0""/></DtmParameter></FDT>")
        Assert.False(window.Visible)
    End Sub

    <Fact>
    Public Sub ConfigIsRefusedAfterTheEvaluationDate()
        Dim frame As New CFdtFrame()
        ' started begins as True, so the False that follows proves Start returned False. The
        ' message box shows the beta text, and the frame logs Config: False.
        Dim started As Boolean = True
        Assert.Equal("ha45d601 Betaversion!", CloseMessageBox(Sub() started = frame.Start("HartDtm.Tests.CExpiredDtm", "ha45d601")))
        Assert.False(started)
        Assert.Contains("Config: False", frame.Events)
    End Sub

End Class
