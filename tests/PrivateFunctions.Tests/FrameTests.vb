Imports Xunit
Imports JALDETO.GUI.Controls
Imports ZedGraph

''' <summary>
''' The private functions as the frame stand-in opens them in a DTM's GUI control (or has the DTM
''' run them), with the device stand-in behind the DTM.
''' </summary>
Public Class FrameTests

    ''' <summary>
    ''' Collects, in the order Controls.Find returns them, the Text of every control with this name
    ''' anywhere under the screen, so repeated rows such as one value label per measured value can
    ''' be compared as one array.
    ''' </summary>
    Private Shared Function Texts(ByVal a_Screen As Control, ByVal a_Name As String) As String()
        Return a_Screen.Controls.Find(a_Name, True).Select(Function(c) c.Text).ToArray()
    End Function

    ''' <summary>
    ''' Searches depth-first and returns the first ZedGraphControl found under the control, or
    ''' Nothing when the subtree holds none, because the chart is nested inside the function's
    ''' screen.
    ''' </summary>
    Private Shared Function Chart(ByVal a_Control As Control) As ZedGraphControl
        If TypeOf a_Control Is ZedGraphControl Then Return CType(a_Control, ZedGraphControl)
        Return a_Control.Controls.Cast(Of Control)().Select(AddressOf Chart).FirstOrDefault(Function(c) c IsNot Nothing)
    End Function

    <Fact>
    Public Sub Ha45d601MeasuredValuesAndSimulationsWorkWithTheDevice()
        ' Each test builds its own rig, so the DTM has already connected and uploaded; disposing
        ' it stops the dialog timer and closes every open window before the next test.
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            ' Sensor type 2 (uploaded) shows both values; their views follow the device.
            Dim values As Control = rig.Open("GDC_MV")
            Assert.Equal({"Temperature", "Output current"}, Texts(values, "lbl_Value"))
            ' Command 142 is answered with nine bytes: a big-endian single of 22.5, one byte of 1,
            ' and a big-endian single of 8.
            rig.Device.Commands(142) = FrameRig.Float(22.5F).Concat({CByte(1)}).Concat(FrameRig.Float(8)).ToArray()
            ' The values show up only once the screen has polled the device, so the test waits; 8
            ' appears with two decimals ("8.00"), the temperature with one.
            Assert.True(FrameRig.WaitFor(Function() Texts(values, "tbx_Value").SequenceEqual({"22.5", "8.00"})))
            ' With the byte of 1 in the reply, both status fields show "bad".
            Assert.Equal({"bad", "bad"}, Texts(values, "tbx_Status"))
            ' The curve labels are the value names with their units in brackets, one curve for
            ' each value shown.
            Assert.Equal({"Temperature [degC]", "Output current [mA]"}, Chart(rig.Open("GDC_TREND")).GraphPane.CurveList.Select(Function(c) c.Label.Text))

            ' The "2" screens read the sensor type from the device first: now a Pt100.
            rig.Device.Commands(150) = {1}
            ' Command 150 now answers 1, so this screen shows only one value, the temperature,
            ' while GDC_MV above still used the uploaded sensor type 2.
            Dim values2 As Control = rig.Open("GDC_MV2")
            Assert.True(FrameRig.WaitFor(Function() Texts(values2, "lbl_Value").SequenceEqual({"Temperature"})))
            Dim trend2 As Control = rig.Open("GDC_TREND2")
            ' The chart's parent stays disabled until the sensor type has been read from the
            ' device.
            Assert.True(FrameRig.WaitFor(Function() Chart(trend2).Parent.Enabled))

            ' A simulation is sent once the user confirms; continuously until stopped.
            Dim simulation As Control = rig.Open("GDC_SIM")
            ' The parameter control holds exactly one TextBox; Single throws if that changes.
            Dim entry As TextBox = FrameRig.Find(Of Control)(simulation, "CParameterControl").Controls.OfType(Of TextBox)().Single()
            Assert.Equal({"Temperature", "20.0"}, {FrameRig.Find(Of CParameterControl)(simulation, "CParameterControl").Caption, entry.Text})
            entry.Text = "25"
            FrameRig.Find(Of Button)(simulation, "SimulationButton").PerformClick()
            ' Command 143 is not stored until the user has confirmed, and the rig's timer clicks
            ' OK on the message box, so the test must wait.
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(143)))
            Assert.Equal(FrameRig.Float(25), rig.Device.Commands(143))
            ' Single proves the confirmation was the only message box shown during the whole run.
            Assert.Equal("Simulation: The simulation changes the outputs of the device. Start it?", rig.Messages.Single())

            Dim simulation2 As Control = rig.Open("GDC_SIM2")
            Dim start As Button = FrameRig.Find(Of Button)(simulation2, "SimulationButton")
            FrameRig.Find(Of Control)(simulation2, "CParameterControl").Controls.OfType(Of TextBox)().Single().Text = "30"
            ' The start button is enabled only after the screen has finished its own start-up
            ' reads.
            Assert.True(FrameRig.WaitFor(Function() start.Enabled))
            start.PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands(143).SequenceEqual(FrameRig.Float(30))))
            ' Removing the stored command and seeing it come back proves the continuous simulation
            ' keeps sending.
            rig.Device.Commands.Remove(143)
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(143)))
            ' While running, the same button reads Stop; clicking it again must bring back Start.
            Assert.Equal("Stop", start.Text)
            start.PerformClick()
            Assert.True(FrameRig.WaitFor(Function() start.Text = "Start"))
        End Using
    End Sub

    <Fact>
    Public Sub MeasuredValues2ShowAndReadTheValuesOnTheScreensThread()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            ' The selectors are answered before the screen has a window.
            Dim values2 As Control = rig.Open("GDC_MV2")
            ' The values are set only after Open returns, so any reply the screen shows must have
            ' been handled on the screen's own thread.
            rig.Device.Commands(142) = FrameRig.Float(22.5F).Concat({CByte(1)}).Concat(FrameRig.Float(8)).ToArray()
            Assert.True(FrameRig.WaitFor(Function() Texts(values2, "tbx_Value").SequenceEqual({"22.5", "8.00"})))
        End Using
    End Sub

    <Fact>
    Public Sub UploadWhileMeasuredValuesAreReadLeavesTheFrameRunning()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            rig.Open("GDC_MV")
            ' Clicks on Upload while the screen reads; a blocked frame thread is interrupted.
            Dim frameThread As Threading.Thread = Threading.Thread.CurrentThread
            ' The watchdog fires once after 20 s and interrupts this thread, which also runs the
            ' frame's messages; a deadlock then ends the test with an exception instead of hanging
            ' it.
            Using watchdog As New Threading.Timer(Sub(state) frameThread.Interrupt(), Nothing, 20000, Threading.Timeout.Infinite)
                ' Forty uploads, 100 ms apart, are started while the screen keeps reading, and
                ' DoEvents lets both run.
                For click As Integer = 1 To 40
                    rig.Frame.Upload()
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                Next
            End Using
            ' LastIndexOf greater than IndexOf means at least one more upload finished
            ' successfully after the one run by the rig's constructor.
            Assert.True(rig.Frame.Events.LastIndexOf("Upload finished: True") > rig.Frame.Events.IndexOf("Upload finished: True"))
        End Using
    End Sub

    <Fact>
    Public Sub SimulationEndsItsTransfersAndLeavesTheDtmOnline()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            Dim simulation As Control = rig.Open("GDC_SIM")
            Dim value As Control = FrameRig.Find(Of Control)(simulation, "CParameterControl")
            FrameRig.Find(Of Button)(simulation, "SimulationButton").PerformClick()
            ' The value control is enabled again only after the single simulation transfer has
            ' ended.
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(143) AndAlso value.Enabled))
            ' The next function reads on the same connection.
            Dim counter As Control = rig.Open("GDC_PB")
            ' The read of 42 on the next screen shows the connection is still usable after the
            ' simulation.
            Assert.True(FrameRig.WaitFor(Function() Entry(counter.Controls.OfType(Of CParameterControl)().Single()).Text = "42"))
            ' Exactly one Online event means the DTM never went offline or back online during the
            ' simulation.
            Assert.Equal({"Online: True"}, rig.Frame.Events.Where(Function(e) e.StartsWith("Online")))
        End Using
    End Sub

    <Fact>
    Public Sub SimulationRefusedByTheDeviceCanBeStartedAgain()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            ' &H10 is response code 16; every command 143 is answered with it.
            rig.Device.ResponseCodes(143) = &H10
            Dim simulation As Control = rig.Open("GDC_SIM")
            Dim start As Button = FrameRig.Find(Of Button)(simulation, "SimulationButton")
            start.PerformClick()
            ' The first message is the start confirmation and the second is the error about the
            ' refused transfer.
            Assert.True(FrameRig.WaitFor(Function() rig.Messages.Count = 2))
            Assert.StartsWith("Communication Error: ", rig.Messages(1))
            Assert.True(FrameRig.WaitFor(Function() start.Text = "Start" AndAlso FrameRig.Find(Of Control)(simulation, "CParameterControl").Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub Trend2FollowsTheSensorTypeOfTheDevice()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            rig.Device.Commands(150) = {1}
            Dim trend2 As Control = rig.Open("GDC_TREND2")
            Assert.True(FrameRig.WaitFor(Function() Chart(trend2).Parent.Enabled))
            Assert.Equal({"Temperature [degC]"}, Chart(trend2).GraphPane.CurveList.Select(Function(c) c.Label.Text))
        End Using
    End Sub

    ''' <summary>
    ''' Waits for the wizard's Next button to become enabled and clicks it; the assertion fails
    ''' after the 20 s wait.
    ''' </summary>
    Private Shared Sub [Next](ByVal a_Wizard As Control)
        Dim bar As CJaldetoProgressBar = FrameRig.Find(Of CJaldetoProgressBar)(a_Wizard, "CJaldetoProgressBar1")
        Assert.True(FrameRig.WaitFor(Function() bar.NextButtonEnabled))
        bar.NextButton.PerformClick()
    End Sub

    ''' <summary>
    ''' Single throws unless the parameter control holds exactly one TextBox.
    ''' </summary>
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
            ' The first Next leaves the start page, the second confirms the entered V-number; both
            ' values are read back through the DTM's parameter XML.
            Assert.Equal({"C000081XYZ", "1"}, {rig.ValueOf("C_NUMBER"), rig.ValueOf("SENSOR_TYPE")})

            ' The HART unit takes the display's unit.
            Dim units As Control = rig.Open("HART_UNITS")
            [Next](units)
            [Next](units)
            ' The first byte sent with command 146 must be 33, the unit code the test expects.
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(146) AndAlso rig.Device.Commands(146)(0) = 33))

            Dim calibration As Control = rig.Open("GDC_CAL")
            [Next](calibration)
            Dim fields As CParameterControl() = calibration.Controls.OfType(Of CParameterControl)().ToArray()
            ' Entry(fields(0)) shows 21.5 once the device has been read; fields(1) takes the value
            ' to send.
            Assert.True(FrameRig.WaitFor(Function() Entry(fields(0)).Text = "21.5"))
            Entry(fields(1)).Text = "21"
            [Next](calibration)
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(147)))
            ' Command 147 carries the entered 21 as a big-endian single.
            Assert.Equal(FrameRig.Float(21), rig.Device.Commands(147))

            Dim counter As Control = rig.Open("GDC_PB")
            Dim count As TextBox = Entry(counter.Controls.OfType(Of CParameterControl)().Single())
            Assert.True(FrameRig.WaitFor(Function() count.Text = "42"))
            ' The reset asks a Yes/No question, so the rig must answer Yes for command 149 to be
            ' sent.
            rig.AnswerButton = "Yes"
            counter.Controls.OfType(Of CJaldetoButton)().Single().PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(149)))
            Assert.Equal("Reset PB counter: Reset the PB counter of the device?", rig.Messages.Last())

            ' The clock is read when the screen opens: 1.1.2027 8:00.
            rig.Device.Commands(151) = {1, 1, 7, 235, 8, 0, 0}
            ' Bytes 2 and 3 of the clock reply form the year big-endian: 7 × 256 + 235 = 2027.
            Dim clock As Control = rig.Open("GDC_RTC")
            Dim parts As TextBox() = clock.Controls.OfType(Of CParameterControl)().Select(AddressOf Entry).ToArray()
            Assert.True(FrameRig.WaitFor(Function() parts(2).Text = "2027"))
            ' The fields are day, month and year; 29.2.2027 is not a date because 2027 is no leap
            ' year, so nothing is sent.
            parts(0).Text = "29"
            parts(1).Text = "2"
            clock.Controls.OfType(Of CJaldetoButton)().Last().PerformClick()
            Assert.Equal("Real-time clock: The date and time are not valid.", rig.Messages.Last())
            ' 2028 is a leap year, so 29.2.2028 is valid and is sent with command 151.
            parts(2).Text = "2028"
            clock.Controls.OfType(Of CJaldetoButton)().Last().PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands(151)(0) = 29))
            ' The year 2028 goes out as 7, 236 (7 × 256 + 236).
            Assert.Equal({29, 2, 7, 236}, rig.Device.Commands(151).Take(4).Select(Function(b) CInt(b)))

            ' Functions without screen, run by the DTM.
            Assert.True(rig.Invoke("GDC_VALIDATION"), String.Join("|", rig.Messages))
            Assert.True(rig.Invoke("GDC_R0"))
            Assert.Equal("100", rig.ValueOf("R0"))
            Assert.True(rig.Invoke("VERIFY_DEVICE"))
        End Using
    End Sub

    <Fact>
    Public Sub SimulationShowsAndSendsTheTemperatureInThePVUnit()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            ' PV unit code 33 shows the simulated temperature in degF.
            CType(rig.Frame.Dtm, Jigfdt.Fdt100.IDtmParameter).SetParameters("", "<FDT><DtmParameter><Variable name=""PV_UNIT"" value=""33""/></DtmParameter></FDT>")
            Dim simulation As Control = rig.Open("GDC_SIM")
            Dim value As CParameterControl = FrameRig.Find(Of CParameterControl)(simulation, "CParameterControl")
            ' The default of 20.0 degC is shown converted: 20 × 9/5 + 32 = 68.0.
            Assert.Equal({"68.0", "degF"}, {Entry(value).Text, value.Unit})
            Entry(value).Text = "77"
            FrameRig.Find(Of Button)(simulation, "SimulationButton").PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(143)))
            ' The entered 77 degF is sent in degC: (77 − 32) × 5/9 = 25.
            Assert.Equal(FrameRig.Float(25), rig.Device.Commands(143))
        End Using
    End Sub

    <Fact>
    Public Sub ParameterValidationLeavesTheVisibilityWithTheDtmsParameters()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            CType(rig.Frame.Dtm, Jigfdt.Fdt100.IDtmParameter).SetParameters("", "<FDT><DtmParameter><Variable name=""SENSOR_TYPE"" value=""1""/></DtmParameter></FDT>")
            Assert.True(rig.Invoke("GDC_VALIDATION"))
            ' The arguments of the next function: the output current is hidden for a Pt100.
            Dim args As IFunctionArgument() = CType(rig.Frame.Dtm, MIDETRA.DTM.DeviceDTM.Business.CDeviceDtm).RTContext.CreateFunctionArguments({"PV", "SV"})
            ' The visibility is read as the tiVisible bit of each argument's flags: PV visible, SV
            ' hidden once sensor type 1 has been validated.
            Assert.Equal({True, False}, args.Select(Function(a) (a.TreeItemFlags And TTreeItemFlags.tiVisible) <> 0))
        End Using
    End Sub

    <Fact>
    Public Sub VerifyDeviceRefusesAnotherDevice()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            ' The device now answers command 0 with bytes other than those it was loaded with, and
            ' a new upload reads them.
            rig.Device.Commands(0) = {&HFE, &H45, &HB9}
            Dim count As Integer = rig.Frame.Events.Count
            ' Only events logged after this upload started count, so the rig's own first upload
            ' cannot satisfy the wait.
            Assert.True(rig.Frame.Upload() AndAlso FrameRig.WaitFor(Function() rig.Frame.Events.Skip(count).Contains("Upload finished: True")))
            Assert.False(rig.Invoke("VERIFY_DEVICE"))
            ' Single proves the refusal shows exactly one message box.
            Assert.Equal("Device type: The connected device is not the one of this DTM.", rig.Messages.Single())
        End Using
    End Sub

    <Fact>
    Public Sub RefusedTransfersShowOneMessageAndScreensTheirTexts()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            ' The clock's six items come in one refused transfer.
            rig.Device.ResponseCodes(151) = 16
            rig.Open("GDC_RTC")
            ' Opening the clock already starts a read, which the device refuses.
            Assert.True(FrameRig.WaitFor(Function() rig.Messages.Count > 0))
            rig.Device.ResponseCodes(146) = 16
            Dim units As Control = rig.Open("HART_UNITS")
            Dim bar As CJaldetoProgressBar = FrameRig.Find(Of CJaldetoProgressBar)(units, "CJaldetoProgressBar1")
            ' Checks the wizard's button layout: Back, Next and Cancel from left to right.
            Assert.True(bar.BackButton.Left < bar.NextButton.Left AndAlso bar.NextButton.Left < bar.CancelButton.Left)
            [Next](units)
            [Next](units)
            Assert.True(FrameRig.WaitFor(Function() rig.Messages.Count > 1))
            ' Exactly two messages: one for the refused clock read, although it covers six items,
            ' and one for the refused unit write.
            Assert.Equal(2, rig.Messages.Count)
            Assert.All(rig.Messages, Sub(m) Assert.Contains("response code 16", m, StringComparison.OrdinalIgnoreCase))
            Dim pane As GraphPane = Chart(rig.Open("GDC_TREND")).GraphPane
            ' With the transfers refused, the trend falls back to the generic axis titles.
            Assert.Equal({"Time [s]", "Value"}, {pane.XAxis.Title.Text, pane.YAxis.Title.Text})
        End Using
    End Sub

    ''' <summary>
    ''' Goes to step 1, chooses the action, enters the password and goes on to step 2.
    ''' </summary>
    Private Shared Sub RunWizard(ByVal a_Wizard As Control, ByVal a_Action As String, ByVal a_Password As String)
        ' Resetting State to 0 restarts the wizard wherever the previous run ended, so RunWizard
        ' can be called repeatedly on the same screen.
        FrameRig.Find(Of CJaldetoProgressBar)(a_Wizard, "CJaldetoProgressBar1").State = 0
        [Next](a_Wizard)
        FrameRig.Find(Of RadioButton)(a_Wizard, a_Action).Checked = True
        FrameRig.Find(Of TextBox)(a_Wizard, "tbx_Password").Text = a_Password
        [Next](a_Wizard)
    End Sub

    <Fact>
    Public Sub Ha45d601WriteProtectionShowsTheDevicesRefusal()
        Using rig As New FrameRig("ha45d601_1_00.CDtmMain", "ha45d601")
            Dim wizard As Control = rig.Open("WRITE_PROTECTION")
            rig.Device.Commands(153) = {1}
            RunWizard(wizard, "rbt_EnableWP", "1234")
            Assert.True(FrameRig.WaitFor(Function() rig.Messages.Count = 1))
            Assert.Equal("Information: The write protection is enabled.", rig.Messages(0))
            ' Command 152 carries the action byte 1 followed by the password padded with spaces to
            ' 10 ASCII characters.
            Assert.Equal(New Byte() {1}.Concat(Text.Encoding.ASCII.GetBytes("1234      ")), rig.Device.Commands(152))

            rig.Device.ResponseCodes(152) = &H10
            RunWizard(wizard, "rbt_DisableWP", "4321")
            Assert.True(FrameRig.WaitFor(Function() rig.Messages.Count = 3))
            ' A refused disable shows two messages, about the password and about the unchanged
            ' protection.
            Assert.Equal({"Information: The password is wrong.", "Information: The write protection is not disabled."}, rig.Messages.Skip(1))

            ' Next without an action goes back to the choice of one.
            Dim bar As CJaldetoProgressBar = FrameRig.Find(Of CJaldetoProgressBar)(wizard, "CJaldetoProgressBar1")
            bar.State = 0
            [Next](wizard)
            ' Unchecking the only checked choice leaves no action selected.
            FrameRig.Find(Of RadioButton)(wizard, "rbt_DisableWP").Checked = False
            [Next](wizard)
            ' The wizard stays on step 1 with Next still enabled instead of moving on.
            Assert.Equal({"1", "True"}, {bar.State.ToString(), bar.NextButtonEnabled.ToString()})
        End Using
    End Sub

    <Fact>
    Public Sub Ha45B900FunctionsWorkWithTheDevice()
        ' The ha45B900 uses another DTM ProgID and its own device data file.
        Using rig As New FrameRig("IPAQX530_HART_FDT12.DtmMain", "ha45B900")
            rig.AnswerButton = "Yes"
            ' The reset runs the device function 3 and ends it again (251, 250, 251, 251).
            Dim reset As Control = rig.Open("RESET")
            Dim progress As ProgressBar = FrameRig.Find(Of ProgressBar)(reset, "ProgressBar1")
            ' A 10 ms timer samples the progress bar into a sorted set, so brief stages in between
            ' are recorded as well.
            Dim stages As New SortedSet(Of Integer)
            Dim timer As New Timer With {.Interval = 10}
            AddHandler timer.Tick, Sub() stages.Add(progress.Value)
            timer.Start()
            FrameRig.Find(Of Button)(reset, "Button1PerformReset").PerformClick()
            ' The reset is finished when the bar has reached 400 and the button is enabled again.
            Assert.True(FrameRig.WaitFor(Function() stages.Contains(400) AndAlso FrameRig.Find(Of Button)(reset, "Button1PerformReset").Enabled))
            timer.Dispose()
            ' The third stage waits for the sensor (function 3) before the function is ended.
            Assert.Contains(stages, Function(s) s > 200 AndAlso s < 300)
            ' The first four bytes sent with command 160 must be 251, 250, 251, 251.
            Assert.Equal(New Byte() {251, 250, 251, 251}, rig.Device.Commands(160).Take(4))
            ' The confirmation box has an empty caption, so the kept message starts with ": ".
            Assert.Equal(": Reset the device now?", rig.Messages(0))

            Dim session As Control = rig.Open("EDIT_SESSION_RESET")
            FrameRig.Find(Of Button)(session, "Button1PerformReset").PerformClick()
            Assert.True(FrameRig.WaitFor(Function() rig.Device.Commands.ContainsKey(161)))
            Assert.Equal({1}, rig.Device.Commands(161).Select(Function(b) CInt(b)))
            ' A refused reset can be tried again.
            Dim resetButton As Button = FrameRig.Find(Of Button)(session, "Button1PerformReset")
            Assert.True(FrameRig.WaitFor(Function() resetButton.Enabled))
            rig.Device.ResponseCodes(161) = &H10
            resetButton.PerformClick()
            ' After a refused reset (code 16) the button must become enabled again so that the
            ' reset can be repeated.
            Assert.True(FrameRig.WaitFor(Function() resetButton.Enabled))

            ' The write protection of the ha45B900 is enabled with action 1.
            rig.AnswerButton = "OK"
            rig.Device.Commands(163) = {1}
            Dim wizard As Control = rig.Open("WRITE_PROTECTION")
            RunWizard(wizard, "rbt_EnableWP", "secret")
            Assert.True(FrameRig.WaitFor(Function() rig.Messages.Last() = "Information: The write protection is enabled."))
            ' For this device the password is padded with spaces to 8 ASCII characters after the
            ' action byte 1.
            Assert.Equal(New Byte() {1}.Concat(Text.Encoding.ASCII.GetBytes("secret  ")), rig.Device.Commands(162))

            ' Functions run by the DTM: the values follow the length unit ft, the tracking velocity ft/s.
            CType(rig.Frame.Dtm, Jigfdt.Fdt100.IDtmParameter).SetParameters("", "<FDT><DtmParameter><Variable name=""LEN_UNIT_SEL"" value=""17709""/></DtmParameter></FDT>")
            Assert.True(rig.Invoke("UNITS"))
            Assert.Equal({"17709", "17400"}, {rig.ValueOf("LEN_UNIT"), rig.ValueOf("VEL_UNIT")})
            ' 3.2808 is the number of feet in one metre, checked to four decimals and parsed with
            ' the invariant culture because the parameter XML uses a decimal point.
            Assert.Equal(3.2808, Double.Parse(rig.ValueOf("SENSOR_HEIGHT"), Globalization.CultureInfo.InvariantCulture), 4)
            Assert.Equal(3.2808, Double.Parse(rig.ValueOf("TRACKING_VELOCITY"), Globalization.CultureInfo.InvariantCulture), 4)
            Assert.True(rig.Invoke("LONG_TAG"))
            ' The long tag is read from the device's data loaded by the rig.
            Assert.Equal("HA45B900", rig.ValueOf("LONG_TAG"))
        End Using
    End Sub
End Class
