Imports Xunit
Imports JALDETO.GUI.Controls
Imports ZedGraph

''' <summary>
''' The private functions as the frame stand-in opens them in a DTM's GUI control (or has the DTM
''' run them), with the device stand-in behind the DTM.
''' </summary>
Public Class FrameTests

    Private Shared Function Texts(ByVal a_Screen As Control, ByVal a_Name As String) As String()
        Return a_Screen.Controls.Find(a_Name, True).Select(Function(c) c.Text).ToArray()
    End Function

    Private Shared Function Chart(ByVal a_Control As Control) As ZedGraphControl
        If TypeOf a_Control Is ZedGraphControl Then Return CType(a_Control, ZedGraphControl)
        Return a_Control.Controls.Cast(Of Control)().Select(AddressOf Chart).FirstOrDefault(Function(c) c IsNot Nothing)
    End Function

    <Fact>
    Public Sub Ha45d601MeasuredValuesAndSimulationsWorkWithTheDevice()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            ' Sensor type 2 (uploaded) shows both values; their views follow the device.
            Dim values As Control = rig.Open("GDC_MV")
            Assert.Equal({"Temperature", "Output current"}, Texts(values, "lbl_Value"))
            rig.Device.Commands(142) = FrameRig.Float(22.5F).Concat({CByte(1)}).Concat(FrameRig.Float(8)).ToArray()
            Assert.True(FrameRig.WaitFor(Function() Texts(values, "tbx_Value").SequenceEqual({"22.5", "8.00"})))
            Assert.Equal({"bad", "bad"}, Texts(values, "tbx_Status"))
            Assert.Equal({"Temperature [degC]", "Output current [mA]"}, Chart(rig.Open("GDC_TREND")).GraphPane.CurveList.Select(Function(c) c.Label.Text))

            ' The "2" screens read the sensor type from the device first: now a Pt100.
            rig.Device.Commands(150) = {1}
            Dim values2 As Control = rig.Open("GDC_MV2")
            Assert.True(FrameRig.WaitFor(Function() Texts(values2, "lbl_Value").SequenceEqual({"Temperature"})))
            Dim trend2 As Control = rig.Open("GDC_TREND2")
            Assert.True(FrameRig.WaitFor(Function() Chart(trend2).Parent.Enabled))

            ' A simulation is sent once the user confirms; continuously until stopped.
            Dim simulation As Control = rig.Open("GDC_SIM")
            Dim entry As TextBox = FrameRig.Find(Of Control)(simulation, "CParameterControl").Controls.OfType(Of TextBox)().Single()
            Assert.Equal({"Temperature", "20.0"}, {FrameRig.Find(Of CParameterControl)(simulation, "CParameterControl").Caption, entry.Text})
            entry.Text = "25"
            FrameRig.Find(Of Button)(simulation, "SimulationButton").PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(143)))
            Assert.Equal(FrameRig.Float(25), rig.Device.Commands(143))
            Assert.Equal("Simulation: The simulation changes the outputs of the device. Start it?", rig.Messages.Single())

            Dim simulation2 As Control = rig.Open("GDC_SIM2")
            Dim start As Button = FrameRig.Find(Of Button)(simulation2, "SimulationButton")
            FrameRig.Find(Of Control)(simulation2, "CParameterControl").Controls.OfType(Of TextBox)().Single().Text = "30"
            Assert.True(FrameRig.WaitFor(Function() start.Enabled))
            start.PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands(143).SequenceEqual(FrameRig.Float(30))))
            rig.Device.Commands.Remove(143)
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(143)))
            Assert.Equal("Stop", start.Text)
            start.PerformClick()
            Assert.True(FrameRig.WaitFor(Function() start.Text = "Start"))
        End Using
    End Sub

    Private Shared Sub [Next](ByVal a_Wizard As Control)
        Dim bar As CJaldetoProgressBar = FrameRig.Find(Of CJaldetoProgressBar)(a_Wizard, "CJaldetoProgressBar1")
        Assert.True(FrameRig.WaitFor(Function() bar.NextButtonEnabled))
        bar.NextButton.PerformClick()
    End Sub

    Private Shared Function Entry(ByVal a_Control As Control) As TextBox
        Return a_Control.Controls.OfType(Of TextBox)().Single()
    End Function

    <Fact>
    Public Sub Ha45d601WizardsAndFunctionsWorkWithTheDevice()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            ' The V-number gives the C-number and the sensor type.
            Dim detection As Control = rig.Open("GDC_DETECT")
            [Next](detection)
            Entry(FrameRig.Find(Of Control)(detection, "Conv_Number")).Text = "VVVVVV1VV5VVVVXYZVVVVVVVVVVV"
            [Next](detection)
            Assert.Equal({"C000081XYZ", "1"}, {rig.ValueOf("C_NUMBER"), rig.ValueOf("SENSOR_TYPE")})

            ' The HART unit takes the display's unit.
            Dim units As Control = rig.Open("HART_UNITS")
            [Next](units)
            [Next](units)
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(146) AndAlso rig.Device.Commands(146)(0) = 33))

            Dim calibration As Control = rig.Open("GDC_CAL")
            [Next](calibration)
            Dim fields As CParameterControl() = calibration.Controls.OfType(Of CParameterControl)().ToArray()
            Assert.True(FrameRig.WaitFor(Function() Entry(fields(0)).Text = "21.5"))
            Entry(fields(1)).Text = "21"
            [Next](calibration)
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(147)))
            Assert.Equal(FrameRig.Float(21), rig.Device.Commands(147))

            Dim counter As Control = rig.Open("GDC_PB")
            Dim count As TextBox = Entry(counter.Controls.OfType(Of CParameterControl)().Single())
            Assert.True(FrameRig.WaitFor(Function() count.Text = "42"))
            rig.AnswerButton = "Yes"
            counter.Controls.OfType(Of CJaldetoButton)().Single().PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(149)))
            Assert.Equal("Reset PB counter: Reset the PB counter of the device?", rig.Messages.Last())

            ' The clock is read when the screen opens: 1.1.2027 8:00.
            rig.Device.Commands(151) = {1, 1, 7, 235, 8, 0, 0}
            Dim clock As Control = rig.Open("GDC_RTC")
            Dim parts As TextBox() = clock.Controls.OfType(Of CParameterControl)().Select(AddressOf Entry).ToArray()
            Assert.True(FrameRig.WaitFor(Function() parts(2).Text = "2027"))
            parts(0).Text = "29"
            parts(1).Text = "2"
            clock.Controls.OfType(Of CJaldetoButton)().Last().PerformClick()
            Assert.Equal("Real-time clock: The date and time are not valid.", rig.Messages.Last())
            parts(2).Text = "2028"
            clock.Controls.OfType(Of CJaldetoButton)().Last().PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands(151)(0) = 29))
            Assert.Equal({29, 2, 7, 236}, rig.Device.Commands(151).Take(4).Select(Function(b) CInt(b)))

            ' Functions without screen, run by the DTM.
            Assert.True(rig.Invoke("GDC_VALIDATION"), String.Join("|", rig.Messages))
            Assert.True(rig.Invoke("GDC_R0"))
            Assert.Equal("100", rig.ValueOf("R0"))
            Assert.True(rig.Invoke("VERIFY_DEVICE"))
        End Using
    End Sub
End Class
