Imports Xunit

''' <summary>
''' The Profibus simulation plug-in (046) as the frame stand-in opens it: functions of the ha45d601
''' DTM whose link calls the FDT1 loader (034), with the device stand-in behind the DTM. Commands
''' 160 (AI), 161 (TOT) and 162 (AO) hold the blocks, 163 their actual modes.
''' </summary>
Public Class ProfibusSimulationTests

    ''' <summary>
    ''' Mono's WinForms does not follow the view models' PropertyChanged, so the screen's bindings
    ''' are read here, as they read themselves on Windows; the text of the control.
    ''' </summary>
    Private Shared Function Shows(ByVal a_Screen As Control, ByVal a_Name As String) As String
        ReadBindings(a_Screen)
        Return FrameRig.Find(Of Control)(a_Screen, a_Name).Text
    End Function

    Private Shared Sub ReadBindings(ByVal a_Control As Control)
        For Each binding As Binding In a_Control.DataBindings
            binding.ReadValue()
        Next
        For Each child As Control In a_Control.Controls
            ReadBindings(child)
        Next
    End Sub

    Private Shared Sub Choose(ByVal a_Screen As Control, ByVal a_Name As String, ByVal a_Index As Integer)
        Dim box As ComboBox = FrameRig.Find(Of ComboBox)(a_Screen, a_Name)
        box.SelectedIndex = a_Index
        box.DataBindings("SelectedIndex").WriteValue()
    End Sub

    <Fact>
    Public Sub ProfibusSimulationsReadAndWriteTheDevice()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            ' The AI block is in manual mode; its screen, shown in process by the loader's holder, reads it.
            rig.Device.Commands(163) = {16, 8, 8}
            rig.Device.Commands(160)(15) = 16
            Array.Copy(FrameRig.Float(33.5F), 0, rig.Device.Commands(160), 9, 4)
            Dim ai As Control = rig.Open("SIM_AI")
            Assert.IsType(Of HMI.Runtime.FDT1.Fdt1PluginHolder)(ai)
            Assert.True(FrameRig.WaitFor(Function() Shows(ai, "tbx_OutValue") = "33.5"))
            Assert.Equal({"Manual", "Manual", "degC"}, {Shows(ai, "cbx_ActualMode"), Shows(ai, "cbx_TargetMode"), Shows(ai, "lbl_U1")})

            ' Target mode automatic and the simulation values are written; the mode is read back.
            FrameRig.Find(Of TextBox)(ai, "tbx_SimValue").Text = "42.5"
            FrameRig.Find(Of TextBox)(ai, "tbx_SimValue").DataBindings("Text").WriteValue()
            Choose(ai, "cbx_TargetMode", 0)
            Choose(ai, "cbx_SimEnabled", 1)
            rig.Device.Commands(163)(0) = 8
            FrameRig.Find(Of Button)(ai, "btn_WriteToDevice").PerformClick()
            Assert.True(FrameRig.WaitFor(Function() Shows(ai, "cbx_ActualMode") = "Auto" AndAlso FrameRig.Find(Of Button)(ai, "btn_WriteToDevice").Enabled))
            Assert.Equal(FrameRig.Float(42.5), rig.Device.Commands(160).Take(4))
            Assert.Equal({1, 8}, {rig.Device.Commands(160)(6), rig.Device.Commands(160)(15)})
            Assert.Equal("42.5", Shows(ai, "tbx_SimValue"))

            ' The fractional simulation value is the function's argument when it opens again; the channel
            ' unit (the block's last word), changed to degF since the upload, is read from the device.
            ai.FindForm().Close()
            rig.Device.Commands(160)(rig.Device.Commands(160).Length - 1) = &HEA
            ai = rig.Open("SIM_AI")
            Assert.True(FrameRig.WaitFor(Function() Shows(ai, "tbx_SimValue") = "42.5" AndAlso Shows(ai, "lbl_U1") = "degF" AndAlso ai.Enabled))

            ' The totalizer and the analog output read their blocks.
            rig.Device.Commands(161) = FrameRig.Float(1300.5F).Concat(rig.Device.Commands(161).Skip(4)).ToArray()
            rig.Device.Commands(162) = FrameRig.Float(62.5F).Concat(rig.Device.Commands(162).Skip(4)).ToArray()
            Dim tot As Control = rig.Open("SIM_TOT")
            Assert.True(FrameRig.WaitFor(Function() Shows(tot, "tbx_OutValue") = "1300.5"))
            Dim ao As Control = rig.Open("SIM_AO")
            Assert.True(FrameRig.WaitFor(Function() Shows(ao, "tbx_OutValue") = "62.5"))
            Assert.Empty(rig.Messages)

            ' The device refuses the AO block: the message comes through the DTM's environment.
            rig.Device.ResponseCodes(162) = 7
            FrameRig.Find(Of Button)(ao, "btn_WriteToDevice").PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Messages.Count = 1))
            Assert.Equal("Simulation: Unable to write the simulation values to the device.", rig.Messages(0))
        End Using
    End Sub

    <Fact>
    Public Sub ProfibusSimulationWriteFailsWhenTheBlockStaysInItsMode()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            ' The AI block is in manual mode and stays there: its actual mode does not follow the target.
            rig.Device.Commands(163) = {16, 8, 8}
            rig.Device.Commands(160)(15) = 16
            Dim ai As Control = rig.Open("SIM_AI")
            Assert.True(FrameRig.WaitFor(Function() Shows(ai, "cbx_TargetMode") = "Manual" AndAlso ai.Enabled))
            FrameRig.Find(Of TextBox)(ai, "tbx_SimValue").Text = "42.5"
            FrameRig.Find(Of TextBox)(ai, "tbx_SimValue").DataBindings("Text").WriteValue()
            Choose(ai, "cbx_TargetMode", 0)
            FrameRig.Find(Of Button)(ai, "btn_WriteToDevice").PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Messages.Count = 1 AndAlso ai.Enabled))
            Assert.Equal("Simulation: Unable to write the simulation values to the device.", rig.Messages(0))
            Assert.NotEqual(FrameRig.Float(42.5), rig.Device.Commands(160).Take(4))
        End Using
    End Sub
End Class
