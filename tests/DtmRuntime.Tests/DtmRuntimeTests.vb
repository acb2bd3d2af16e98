Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions
Imports Jigfdt.COMInterop
Imports Jigfdt.Fdt100
Imports MIDETRA.DTM.DeviceDTM.Business
Imports MIDETRA.DTM.DeviceDTM.Business.Remoting
Imports MIDETRA.DTM.FDT.Comm_PB
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.Model.PrivateFunctions
Imports Xunit

Public Class DtmRuntimeTests

    ''' <summary>
    ''' This is the user information that IDtm.Config receives: a planning engineer named tester.
    ''' </summary>
    Private Const USER_XML As String = "<FDT><UserInformation userLevel=""planningEngineer"" name=""tester""/></FDT>"

    ''' <summary>
    ''' The device type id is the only part that varies. The runtime accepts 201, Profibus uses 202,
    ''' and IDtm.InitNew refuses 999.
    ''' </summary>
    Private Shared Function DeviceTypeXml(ByVal aDeviceTypeId As Integer) As String
        Return "<FDT><DtmDeviceType manufacturerId=""38"" deviceTypeId=""" & aDeviceTypeId & """ subDeviceType=""1""/></FDT>"
    End Function

    ''' <summary>
    ''' Runs a new DTM through IPersistStreamInit.InitNew, Environment, IDtm.InitNew and Config.
    ''' </summary>
    Private Shared Function StartNew(ByVal aDtm As CDeviceDtm, ByVal aFrame As CFrame, ByVal aDeviceTypeId As Integer) As CDeviceDtm
        ' The order matters: StateChangesAreRefusedInTheWrongFdtState shows that Config fails
        ' before Environment and IDtm.InitNew, and that a second IPersistStreamInit.InitNew
        ' throws.
        CType(aDtm, UCOMIPersistStreamInit).InitNew()
        Assert.True(CType(aDtm, IDtm).Environment("TT1", aFrame))
        Assert.True(CType(aDtm, IDtm).InitNew(DeviceTypeXml(aDeviceTypeId)))
        Assert.True(CType(aDtm, IDtm).Config(USER_XML))
        Return aDtm
    End Function

    Private Shared Function ValueOf(ByVal aParametersXml As String, ByVal aName As String) As String
        ' The regex returns the value attribute of the Variable with the given name. When nothing
        ' matches, Groups(1).Value is an empty string. The name is inserted unescaped, so it must
        ' not contain regex metacharacters.
        Return Regex.Match(aParametersXml, "name=""" & aName & """[^>]* value=""([^""]*)""").Groups(1).Value
    End Function

    <Fact>
    Public Sub FrameRunsTheDtmThroughItsFdtCalls()
        Dim frame As New CFrame()
        Dim dtm As CDeviceDtm = StartNew(New CTestDtm(), frame, 201)
        Dim idtm As IDtm = dtm
        Dim parameters As IDtmParameter = dtm

        Dim functions As String = idtm.GetFunctions("<FDT/>")
        Assert.Contains("<StandardFunction fdt:name=""OFFLINE""", functions)
        ' RESET runs asynchronously and reports through OnInvokedFunctionFinished, so the check
        ' waits for that event before reading TAG. The result "RESET-TT1" is ResetTag's prefix
        ' followed by the system tag given to Environment.
        Assert.True(idtm.InvokeFunctionRequest("I1", "<FDT><FunctionCall functionId=""RESET""/></FDT>"))
        Assert.True(frame.WaitFor("finished:I1:True"))
        Assert.Equal("RESET-TT1", ValueOf(parameters.GetParameters(""), "TAG"))

        ' An empty parameter path lets the XML address any variable by name.
        Assert.True(parameters.SetParameters("", "<FDT><DtmParameter><Variable name=""UPPER"" value=""150""/></DtmParameter></FDT>"))
        Assert.Equal("150", ValueOf(parameters.GetParameters("UPPER"), "UPPER"))

        Assert.True(idtm.SetCommunication(frame))
        ' The HART command 130 answer is a unit code of 33 followed by the bytes 43 7A 00 00,
        ' which are 250 as a big-endian Single. The upload therefore sets PV_UNIT to 33 and UPPER
        ' to 250.
        frame.Memory(130) = New Byte() {33, &H43, &H7A, 0, 0}
        ' Uploading needs the communication set above, and it leaves the DTM in the online FDT
        ' state.
        Assert.True(CType(dtm, IDtmOnlineParameter).UploadRequest("U1", ""))
        Assert.True(frame.WaitFor("upload:U1:True"))
        Assert.Equal("250", ValueOf(parameters.GetParameters(""), "UPPER"))
        Assert.Equal("33", ValueOf(parameters.GetParameters(""), "PV_UNIT"))
        Assert.Equal(CRTDtmInterface.RTDtmFdtState.dfsOnline, dtm.FdtState)

        Assert.True(parameters.SetParameters("", "<FDT><DtmParameter><Variable name=""UPPER"" value=""80""/></DtmParameter></FDT>"))
        ' The download sends command 131, and CFrame stores that command's bytes in Memory(130).
        ' UPPER = 80 becomes 42 A0 00 00 after the unchanged unit byte 33.
        Assert.True(CType(dtm, IDtmOnlineParameter).DownloadRequest("D1", ""))
        Assert.True(frame.WaitFor("download:D1:True"))
        Assert.Equal(New Byte() {33, &H42, &HA0, 0, 0}, frame.Memory(130))

        Dim data As New IO.MemoryStream()
        ' IsDirty is 1 after the parameter changes. Save with clearDirty True resets it to 0.
        Assert.Equal(1, CType(dtm, UCOMIPersistStreamInit).IsDirty())
        CType(dtm, UCOMIPersistStreamInit).Save(New CComStream(data), True)
        Assert.Equal(0, CType(dtm, UCOMIPersistStreamInit).IsDirty())

        Dim loaded As New CTestDtm()
        ' The stream is rewound so that Load reads from the start of what Save wrote.
        data.Position = 0
        CType(loaded, UCOMIPersistStreamInit).Load(New CComStream(data))
        ' A DTM restored by Load still needs Environment and Config, but not IDtm.InitNew, before
        ' its parameters match the saved DTM's.
        Assert.True(CType(loaded, IDtm).Environment("TT1", frame))
        Assert.True(CType(loaded, IDtm).Config(USER_XML))
        Assert.Equal(parameters.GetParameters(""), CType(loaded, IDtmParameter).GetParameters(""))
    End Sub

    <Fact>
    Public Sub PrivateFunctionCommunicationReadsItemsFromTheDevice()
        Dim frame As New CFrame()
        Dim dtm As CDeviceDtm = StartNew(New CTestDtm(), frame, 201)
        ' The application environment has no communication until SetCommunication hands over the
        ' frame.
        Assert.Null(dtm.RTContext.CreateAppEnvironment().Communication)
        Assert.True(CType(dtm, IDtm).SetCommunication(frame))
        Dim communication As MIDETRA.DTM.PrivateFunctions.ICommunication = dtm.RTContext.CreateAppEnvironment().Communication
        frame.Memory(130) = New Byte() {32, &H43, &H7A, 0, 0}
        Dim values As New Concurrent.BlockingCollection(Of String)
        ' readAsyncGroup answers on another thread. The BlockingCollection carries "item=value"
        ' back, and TryTake waits up to 20000 ms.
        AddHandler communication.ReadAsyncEvent, Sub(args As MIDETRA.DTM.PrivateFunctions.IReadItemEventArgs) values.Add(args.Item & "=" & args.Value)
        communication.readAsyncGroup(New String() {"UPPER"})
        Dim value As String = Nothing
        Assert.True(values.TryTake(value, 20000))
        Assert.Equal("UPPER=250", value)
    End Sub

    <Fact>
    Public Sub StateChangesAreRefusedInTheWrongFdtState()
        Dim frame As New CFrame()
        Dim dtm As New CTestDtm()
        Dim persist As UCOMIPersistStreamInit = dtm
        Dim idtm As IDtm = dtm
        ' Config is refused before initialisation. A second IPersistStreamInit.InitNew throws.
        ' Config is still refused after Environment alone, and Save throws at that point.
        Assert.False(idtm.Config(USER_XML))
        persist.InitNew()
        Assert.Throws(Of InvalidOperationException)(Sub() persist.InitNew())
        Assert.True(idtm.Environment("TT1", frame))
        Assert.False(idtm.Config(USER_XML))
        Assert.Throws(Of InvalidOperationException)(Sub() persist.Save(New CComStream(New IO.MemoryStream()), True))
        ' The unknown device type 999 is refused. After that, a valid IDtm.InitNew succeeds, but
        ' SetCommunication is refused until Config has run.
        Assert.False(idtm.InitNew(DeviceTypeXml(999)))
        Assert.True(idtm.InitNew(DeviceTypeXml(201)))
        Assert.False(idtm.SetCommunication(frame))
        Assert.True(idtm.Config(USER_XML))
        ' Without communication, a configured DTM refuses to upload and stays in dfsConfigured.
        Assert.False(CType(dtm, IDtmOnlineParameter).UploadRequest("U1", ""))
        Assert.Equal(CRTDtmInterface.RTDtmFdtState.dfsConfigured, dtm.FdtState)
    End Sub

    <Fact>
    Public Sub SetLanguageFallsBackToTheClosestListedLanguage()
        Dim dtm As CDeviceDtm = StartNew(New CTestDtm(), New CFrame(), 201)
        ' &HC07 is locale 3079, which is not listed, so the DTM falls back to 1031, which has the
        ' same primary language. &H40C (1036) has no listed match, so it is refused and the
        ' language stays 1031.
        Assert.True(CType(dtm, IDtm).SetLanguage(&HC07))
        Assert.Equal(1031, dtm.RTContext.CurrentLanguageId)
        Assert.False(CType(dtm, IDtm).SetLanguage(&H40C))
        Assert.Equal(1031, dtm.RTContext.CurrentLanguageId)
    End Sub

    <Fact>
    Public Sub DictResolverTranslatesReferencesAndReportsUnknownKeys()
        Dim frame As New CFrame()
        Dim dtm As CDeviceDtm = StartNew(New CTestDtm(), frame, 201)
        dtm.RTContext.CurrentLanguageId = 1031
        Dim text As String = "$(greeting) world"
        ' Each $(key) reference is replaced from TestDict in the current language 1031, so
        ' "greeting" becomes "Hallo" and the rest of the text stays as it is.
        Assert.True(CRTDictResolver.ResolveDictionaryReferences(dtm.RTContext, text, "TestDict"))
        Assert.Equal("Hallo world", text)
        text = "$(missing)"
        ' An unknown key makes the call return False. It also sends an error message through the
        ' frame's OnErrorMessage, which the frame logs as "error:".
        Assert.False(CRTDictResolver.ResolveDictionaryReferences(dtm.RTContext, text, "TestDict"))
        Assert.True(frame.WaitFor("error:CRTDictResolver: 'missing' not found in the dictionary."))
    End Sub

End Class
