Imports Xunit
Imports GDC.Methods
Imports JALDETO.GUI.Controls

Public Class GdcWizardTests

    Private m_Device As New TestCommunication
    Private m_Env As New TestEnvironment With {.Communication = m_Device}

    Private Shared Function M(ByVal a_Value As String) As TestArgument
        Return New TestArgument(a_Value)
    End Function

    Private Shared Function Find(Of T As Control)(ByVal a_Screen As IExternGUIControl, ByVal a_Name As String) As T
        Return CType(a_Screen.ExternControl.Controls.Find(a_Name, True)(0), T)
    End Function

    Private Shared Sub [Next](ByVal a_Screen As IExternGUIControl)
        Find(Of CJaldetoProgressBar)(a_Screen, "CJaldetoProgressBar1").NextButton.PerformClick()
    End Sub

    Private Shared Function Entry(ByVal a_Control As Control) As TextBox
        Return a_Control.Controls.OfType(Of TextBox)().Single()
    End Function

    <Fact>
    Public Sub DeviceDetectionDerivesTheCNumberAndSetsThePresetsOfTheVNumber()
        Dim cNumber As New TestArgument("C000000000")
        Dim preset As New TestArgument("0", "", "Sensor")
        ' Preset: 7 when the V-number's seventh character is 1 or 4, 9 when it is A.
        Dim args As IFunctionArgument() = {M("CG1"), M(""), cNumber, New TestArgument("", "", "V-number"),
                                           preset, M("2;1;1"), M("7"), M("2;14"), M("9"), M("2;A")}
        Dim screen As IExternGUIControl = CMethods.GDCDeviceDetection(args, m_Env)
        Dim number As Control = Find(Of Control)(screen, "Conv_Number")
        [Next](screen)
        Entry(number).Text = "VVVVVVAVV5VVVVXYZVVVVVVVVVVV"
        Assert.Equal("C000011XYZ", cNumber.Value)

        [Next](screen)
        Assert.Equal({"9", "1"}, {preset.Value, m_Env.Messages.Count.ToString()})

        ' A number that fits no preset stays in step 1 and says so.
        Find(Of CJaldetoProgressBar)(screen, "CJaldetoProgressBar1").State = 1
        Entry(number).Text = "VVVVVVBVV5VVVVXYZVVVVVVVVVVV"
        [Next](screen)
        Assert.Equal(1, Find(Of CJaldetoProgressBar)(screen, "CJaldetoProgressBar1").State)
        Assert.Equal("The V-number does not fit this device.", Find(Of Label)(screen, "Lbl_Message").Text)
        Assert.Equal("9", preset.Value)
    End Sub

    Private Function HartUnitArgs() As IFunctionArgument()
        Return {New TestArgument("0") With {.RawDisplayList = {"0:Display units", "1:HART default units"}},
                M("DISPLAY_UNITS_START"), New TestArgument("0", "DISP_UNIT"), M("DISPLAY_UNITS_END"),
                M("HART_DEFAULT_UNITS_START"), New TestArgument("0", "PV_UNIT_37"), M("HART_DEFAULT_UNITS_END"),
                M("HART_UNITS_START"), New TestArgument("0", "PV_UNIT_32"), M("DISP_UNIT"), M("HART_UNITS_END")}
    End Function

    <Fact>
    Public Sub HartUnitsTakeTheDisplayOrTheDefaultUnits()
        m_Device.Store("DISP_UNIT") = "33"
        m_Device.Store("PV_UNIT_37") = "32"
        Dim screen As IExternGUIControl = CMethods.HartUnits(HartUnitArgs(), m_Env)
        [Next](screen)
        [Next](screen)
        Assert.Equal("33", m_Device.Store("PV_UNIT_32"))
        [Next](screen)

        Find(Of Control)(screen, "CParam_HartUnits").Controls.OfType(Of ComboBox)().Single().SelectedIndex = 1
        [Next](screen)
        [Next](screen)
        Assert.Equal("32", m_Device.Store("PV_UNIT_32"))
        Assert.Equal("The HART units are set. Press Next to finish.", Find(Of CJaldetoLabel)(screen, "CPressNextToCopy").Caption)

        m_Device.Failing("PV_UNIT_32") = 16
        [Next](screen)
        [Next](screen)
        [Next](screen)
        Assert.Contains("Response Code: 16", m_Env.Messages.First())
    End Sub

    <Fact>
    Public Sub CalibrationWritesTheReferenceAndShowsTheNewValue()
        m_Device.Store("PV") = "12.1"
        AddHandler m_Device.WriteAsyncEvent, Sub(a) m_Device.Store("PV") = "12.5"
        Dim reference As New TestArgument("0", "CAL_REF", "Reference")
        Dim screen As IExternGUIControl = CMethods.GDCCalibration({New TestArgument("0", "PV", "Value"), reference}, m_Env)
        [Next](screen)
        Dim controls As CParameterControl() = screen.ExternControl.Controls.OfType(Of CParameterControl)().ToArray()
        Assert.Equal("12.1", Entry(controls(0)).Text)

        Entry(controls(1)).Text = "x"
        [Next](screen)
        Assert.Equal("Calibration: The reference value is not valid.", m_Env.Messages.Single())

        Entry(controls(1)).Text = "12.5"
        [Next](screen)
        Assert.Equal({"12.5", "12.5"}, {m_Device.Store("CAL_REF"), Entry(controls(0)).Text})
        Assert.Equal("Done. Press Next to finish.", screen.ExternControl.Controls.OfType(Of CJaldetoLabel)().Single().Caption)
    End Sub

    <Fact>
    Public Sub PBCounterIsResetOnceTheUserAgrees()
        m_Device.Store("PB_COUNT") = "42"
        AddHandler m_Device.WriteAsyncEvent, Sub(a) m_Device.Store("PB_COUNT") = "0"
        Dim screen As IExternGUIControl = CMethods.GdcResetPBCounter({New TestArgument("0", "PB_COUNT", "PB counter"), New TestArgument("1", "PB_RESET")}, m_Env)
        Dim counter As TextBox = Entry(screen.ExternControl.Controls.OfType(Of CParameterControl)().Single())
        Dim reset As Button = screen.ExternControl.Controls.OfType(Of CJaldetoButton)().Single()
        Assert.Equal("42", counter.Text)

        m_Env.Answer = DialogResult.No
        reset.PerformClick()
        Assert.Equal("42", counter.Text)
        m_Env.Answer = DialogResult.Yes
        reset.PerformClick()
        Assert.Equal({"1", "0"}, {m_Device.Store("PB_RESET"), counter.Text})

        m_Device.Failing("PB_RESET") = 7
        reset.PerformClick()
        Assert.Contains("code 7", m_Env.Messages.Last())
        Assert.True(reset.Enabled)
    End Sub

    <Fact>
    Public Sub RTCSettingWritesARealDateOnly()
        Dim items As String() = {"RTC_DAY", "RTC_MONTH", "RTC_YEAR", "RTC_HOUR", "RTC_MINUTE", "RTC_SECOND"}
        Dim values As String() = {"28", "2", "2023", "23", "59", "0"}
        For i As Integer = 0 To 5
            m_Device.Store(items(i)) = values(i)
        Next
        Dim screen As IExternGUIControl = CMethods.GdcRTCSetting(items.Select(Function(item) New TestArgument("0", item)).ToArray(), m_Env)
        Dim fields As TextBox() = screen.ExternControl.Controls.OfType(Of CParameterControl)().Select(AddressOf Entry).ToArray()
        Dim write As Button = screen.ExternControl.Controls.OfType(Of CJaldetoButton)().Last()
        Assert.Equal(values, fields.Select(Function(f) f.Text).ToArray())

        fields(0).Text = "29"
        write.PerformClick()
        Assert.Equal("Real-time clock: The date and time are not valid.", m_Env.Messages.Single())
        fields(2).Text = "2024"
        write.PerformClick()
        Assert.Equal({"29", "2024"}, {m_Device.Store("RTC_DAY"), m_Device.Store("RTC_YEAR")})

        screen.ExternControl.Controls.OfType(Of CJaldetoButton)().First().PerformClick()
        Assert.Equal(DateTime.Now.Year.ToString(), fields(2).Text)
    End Sub
End Class
