Option Strict On
Option Explicit On

Imports MIDETRA.DTM.DeviceDTM.Business
Imports MIDETRA.DTM.DeviceDTM.Business.Remoting
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.Model.PrivateFunctions
Imports Xunit

Public Class DeviceBusinessTests

    <Fact>
    Public Sub DtmReadsItsConfigEntriesAndTracesTheSystemSummary()
        ' A GUID in the folder name keeps this config file apart from other runs and from the
        ' shared install folder.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "DtmConfigTest" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        ' The config sets the trace destination and level and turns AsyncSaveBehavior on.
        ' AcceptCommRequestWhileGoingOffline has no entry, so it must keep its declared default.
        IO.File.WriteAllText(IO.Path.Combine(folder, CDtmContext.CONFIG_FILE_NAME), _
            "<config><section name=""Trace""><entry name=""Destination"" value=""Trace""/><entry name=""Level"" value=""Information""/></section>" & _
            "<section name=""FDT""><entry name=""AsyncSaveBehavior"" value=""true""/></section></config>")
        Dim output As New IO.StringWriter()
        Dim listener As New Diagnostics.TextWriterTraceListener(output)
        ' The listener is attached before the DTM is built, because the system and .NET summaries
        ' only appear in text captured while the DTM is created and read.
        Trace.Listeners.Add(listener)
        Try
            Dim dtm As New CTestDtm(folder)
            Assert.True(dtm.RTContext.AsyncSaveBehavior)
            Assert.Equal(DtmConfigEntries.FDT_ACCEPT_COMM_REQUEST_WHILE_GOING_OFFLINE_DEF, dtm.RTContext.AcceptCommRequestWhileGoingOffline)
        Finally
            Trace.Listeners.Remove(listener)
        End Try
        Assert.Contains("System Summary", output.ToString())
        Assert.Contains(".NET Summary", output.ToString())
    End Sub

End Class
