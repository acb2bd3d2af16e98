Option Strict On
Option Explicit On

Imports Jigfdt.Fdt100
Imports LANTAVIA.DTM.Comm_PB.BMCP
Imports MIDETRA.DTM.DeviceDTM.Business
Imports MIDETRA.DTM.FDT.Comm_PB
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.Model.DataServer
Imports Xunit

Public Class ProfibusTests

    ''' <summary>
    ''' The startup order is the same as the HART DTM's, with the Profibus double, tag PB1 and
    ''' device type 202.
    ''' </summary>
    Private Shared Function StartProfibus(ByVal aFrame As CFrame) As CDeviceDtm
        Dim dtm As New CTestProfibusDtm()
        CType(dtm, Jigfdt.COMInterop.UCOMIPersistStreamInit).InitNew()
        Assert.True(CType(dtm, IDtm).Environment("PB1", aFrame))
        Assert.True(CType(dtm, IDtm).InitNew("<FDT><DtmDeviceType manufacturerId=""38"" deviceTypeId=""202"" subDeviceType=""1""/></FDT>"))
        Assert.True(CType(dtm, IDtm).Config("<FDT><UserInformation userLevel=""planningEngineer""/></FDT>"))
        Return dtm
    End Function

    ''' <summary>
    ''' ModuleOfSlot parses a BMCP string with a slave that knows only the AI16 (41) and AI32 (43)
    ''' module types, and returns the type id it finds at the given slot.
    ''' </summary>
    Private Shared Function ModuleOfSlot(ByVal aBMCP As String, ByVal aSlot As Integer) As String
        Dim slave As New CSlaveBMCP(False)
        slave.AddModuleType("AI16", "41", "AI 16")
        slave.AddModuleType("AI32", "43", "AI 32")
        Assert.True(slave.SetBMCP(aBMCP))
        Return slave.GetModuleTypeID(aSlot)
    End Function

    <Fact>
    Public Sub ProfibusModelKeepsParameterFrameModulesAndChannelsInStep()
        Dim frame As New CFrame()
        Dim dtm As CDeviceDtm = StartProfibus(frame)
        Dim model As CProfibusDtmDataModel = CType(dtm.RTContext.DataModel, CProfibusDtmDataModel)
        Dim server As CDtmServer = model.GetDataServer(CProcessTransServer.MainServerId)
        ' At the start, slot 2 of the BMCP holds AI32 and MOD1 shows AI 16, so the module
        ' parameters are built from the same BMCP.
        Dim bmcp As String = server.GetParameter("BMCP").ValueText
        Assert.Equal("AI32", ModuleOfSlot(bmcp, 2))
        Assert.Equal("AI 16", server.GetParameter("MOD1").GetClassDisplayValue())

        Dim channels As IFdtChannelCollection = CType(dtm, IDtmChannel).GetChannels()
        ' There are two channels. Pressure32's parameters place it at bit 16 with a length of 32.
        Assert.Equal(2, channels.Count)
        Assert.Contains("bitPosition=""16"" bitLength=""32""", CType(channels.Item("Pressure32"), IFdtChannel).GetChannelParameters("", ""))

        ' Setting MOD2 rewrites slot 2 of the BMCP, and writing the old BMCP back restores MOD2.
        ' The link between the two therefore holds in both directions.
        Assert.True(CType(dtm, IDtmParameter).SetParameters("", "<FDT><DtmParameter><Variable name=""MOD2"" value=""AI 16""/></DtmParameter></FDT>"))
        Assert.Equal("AI16", ModuleOfSlot(server.GetParameter("BMCP").ValueText, 2))
        server.GetParameter("BMCP").Value = bmcp
        Assert.Equal("AI 32", server.GetParameter("MOD2").GetClassDisplayValue())

        ' Each Module line gives a display name and a hex id, and the line after it becomes that
        ' module's TypeId.
        Dim gsd As String = ";GSD" & vbLf & "Module = ""AI 16"" 0x41" & vbLf & "AI16-GSD" & vbLf & "EndModule" & vbLf & _
                            "Module = ""AI 32"" 0x43" & vbLf & "AI32-GSD" & vbLf & "EndModule" & vbLf
        Dim modules As CRTModuleElement() = model.GetInternalChannelModules(gsd)
        Assert.Equal(New String() {"AI16-GSD", "AI32-GSD"}, Array.ConvertAll(modules, Function(m As CRTModuleElement) m.TypeId))
        ' A GSD file with CRLF line ends gives the same modules.
        Assert.Equal(New String() {"AI16-GSD", "AI32-GSD"}, Array.ConvertAll(model.GetInternalChannelModules(gsd.Replace(vbLf, vbCrLf)), Function(m As CRTModuleElement) m.TypeId))
        ' The second module, AI 32, refers to the Pressure32 channel.
        Assert.Equal("Pressure32", modules(1).CrtChannelRefElements(0).IdRef)
    End Sub

    <Fact>
    Public Sub UploadReadsTheDeviceThroughDpv1Packets()
        Dim frame As New CFrame()
        Dim dtm As CDeviceDtm = StartProfibus(frame)
        ' A DPV1 read of slot 1 index 10 returns Memory(10). The single byte 2 makes MOD1 show AI
        ' 32 after the upload of just MOD1.
        frame.Memory(10) = New Byte() {2}
        Assert.True(CType(dtm, IDtm).SetCommunication(frame))
        Assert.True(CType(dtm, IDtmOnlineParameter).UploadRequest("U1", "MOD1"))
        Assert.True(frame.WaitFor("upload:U1:True"))
        ' The logged request shows the exact read frame: reference C1, slot 1, index 10.
        Assert.True(frame.WaitFor("request:<FDT xmlns:fdt=""x-schema:FDTDataTypesSchema.xml"" xmlns:PbDpv1Comm=""x-schema:FDTProfibusDPV1CommunicationSchema.xml""><PbDpv1Comm:ReadRequest communicationReference=""C1"" slot=""1"" index=""10"" /></FDT>"))
        Dim server As CDtmServer = CType(dtm.RTContext.DataModel, CDtmDataModel).GetDataServer(CProcessTransServer.MainServerId)
        Assert.Equal("AI 32", server.GetParameter("MOD1").GetClassDisplayValue())
    End Sub

    <Fact>
    Public Sub Dpv1ErrorCodesMustBeThreeBytesUnlessAllZero()
        Dim dtm As CDeviceDtm = StartProfibus(New CFrame())
        Dim packet As New CCommDpv1Packet()
        Dim head As String = "<FDT xmlns:fdt=""x-schema:FDTDataTypesSchema.xml"" xmlns:PbDpv1Comm=""x-schema:FDTProfibusDPV1CommunicationSchema.xml""><PbDpv1Comm:WriteResponse communicationReference=""C1"" slot=""1"" index=""2"" errorCode="""
        ' An all-zero code "0000" is accepted and stored as three zero bytes. The four non-zero
        ' bytes "01020304" make ReadXML fail.
        Assert.True(packet.ReadXML(head & "0000""/></FDT>", dtm.RTContext))
        Assert.Equal(New Byte() {0, 0, 0}, packet.ErrorCodes)
        Assert.Equal(RTCommSchemaType.RTComm_Write_Rsp, packet.SchemaCommType)
        Assert.False(packet.ReadXML(head & "01020304""/></FDT>", dtm.RTContext))
    End Sub

End Class
