Imports Xunit
Imports GDC.Methods
Imports JALDETO.GUI.Controls

''' <summary>
''' Drives the wizards through their CJaldetoProgressBar: Next clicks the bar's NextButton, and
''' State gives the current step, starting at 0.
''' </summary>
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
        ' Each parameter control used here holds exactly one TextBox; Single throws otherwise.
        Return a_Control.Controls.OfType(Of TextBox)().Single()
    End Function

    <Fact>
    Public Sub DeviceDetectionKeepsStep1ForACNumberThatFitsNoPreset()
        Dim preset As New TestArgument("0", "", "Sensor")
        ' Preset: 7 when the C-number's sixth character is 8.
        Dim args As IFunctionArgument() = {M("XX"), M(""), M("C000000000"), New TestArgument("", "", "C-number"),
                                           preset, M("1;1"), M("7"), M("1;8")}
        ' The C-number template is ten characters long, and the preset is a separate argument that
        ' starts at "0".
        Dim screen As IExternGUIControl = CMethods.GDCDeviceDetection(args, m_Env)
        [Next](screen)
        ' The sixth character is 9, which matches no preset rule, so the wizard stays on step 1,
        ' shows its message and leaves the preset unchanged.
        Entry(Find(Of Control)(screen, "Conv_Number")).Text = "ABCDE91234"
        [Next](screen)
        Assert.Equal(1, Find(Of CJaldetoProgressBar)(screen, "CJaldetoProgressBar1").State)
        Assert.Equal("The C-number does not fit this device.", Find(Of Label)(screen, "Lbl_Message").Text)
        Assert.Equal("0", preset.Value)

        ' With 8 as the sixth character the rule matches, and the next step sets the preset to 7.
        Entry(Find(Of Control)(screen, "Conv_Number")).Text = "ABCDE81234"
        [Next](screen)
        Assert.Equal("7", preset.Value)
    End Sub

    Private Function HartUnitArgs() As IFunctionArgument()
        ' The first argument chooses the unit source from its display list (0 display units, 1
        ' HART default units); each following block lists the items of one source, and the last
        ' block pairs the target PV_UNIT_32 with DISP_UNIT.
        Return {New TestArgument("0") With {.RawDisplayList = {"0:Display units", "1:HART default units"}},
                M("DISPLAY_UNITS_START"), New TestArgument("0", "DISP_UNIT"), M("DISPLAY_UNITS_END"),
                M("HART_DEFAULT_UNITS_START"), New TestArgument("0", "PV_UNIT_37"), M("HART_DEFAULT_UNITS_END"),
                M("HART_UNITS_START"), New TestArgument("0", "PV_UNIT_32"), M("DISP_UNIT"), M("HART_UNITS_END")}
    End Function

    <Fact>
    Public Sub HartUnitsTakeTheDefaultUnitsOfTheItemsOfCommand37()
        m_Device.Store("PV_UNIT_37") = "32"
        Dim args As IFunctionArgument() = HartUnitArgs()
        ' The value 1 selects the HART default units, so the wizard reads PV_UNIT_37 rather than
        ' DISP_UNIT.
        args(0).Value = "1"
        Dim screen As IExternGUIControl = CMethods.HartUnits(args, m_Env)
        [Next](screen)
        [Next](screen)
        ' The 32 read from PV_UNIT_37 is written to the device as PV_UNIT_32.
        Assert.Equal("32", m_Device.Store("PV_UNIT_32"))
        Assert.Equal("The HART units are set. Press Next to finish.", Find(Of CJaldetoLabel)(screen, "CPressNextToCopy").Caption)

        ' The next pass through the steps writes PV_UNIT_32 again, and this time the device
        ' refuses it with code 16.
        m_Device.Failing("PV_UNIT_32") = 16
        [Next](screen)
        [Next](screen)
        [Next](screen)
        Assert.Contains("Response Code: 16", m_Env.Messages.First())
    End Sub

    <Fact>
    Public Sub CalibrationRefusesAnInvalidReferenceAndStartsAgainAfterAFailedWrite()
        ' The device reports 12.1 as the value shown in the calibration's first step.
        m_Device.Store("PV") = "12.1"
        Dim screen As IExternGUIControl = CMethods.GDCCalibration({New TestArgument("0", "PV", "Value"), New TestArgument("0", "CAL_REF", "Reference")}, m_Env)
        Dim bar As CJaldetoProgressBar = Find(Of CJaldetoProgressBar)(screen, "CJaldetoProgressBar1")
        [Next](screen)
        ' The last parameter control on the screen holds the reference entry.
        Dim reference As TextBox = Entry(screen.ExternControl.Controls.OfType(Of CParameterControl)().Last())
        reference.Text = "x"
        [Next](screen)
        ' "x" is not a number, so the wizard reports the message and stays on step 1.
        Assert.Equal({"Calibration: The reference value is not valid.", "1"}, {m_Env.Messages.Single(), bar.State.ToString()})

        ' A valid reference whose write the device refuses sends the wizard back to step 0 with
        ' the code in the last message.
        m_Device.Failing("CAL_REF") = 16
        reference.Text = "12.5"
        [Next](screen)
        Assert.EndsWith("code 16", m_Env.Messages.Last())
        Assert.Equal(0, bar.State)
    End Sub

    <Fact>
    Public Sub PBCounterStaysWhenTheUserSaysNoOrTheDeviceRefuses()
        m_Device.Store("PB_COUNT") = "42"
        Dim screen As IExternGUIControl = CMethods.GdcResetPBCounter({New TestArgument("0", "PB_COUNT", "PB counter"), New TestArgument("1", "PB_RESET")}, m_Env)
        Dim counter As TextBox = Entry(screen.ExternControl.Controls.OfType(Of CParameterControl)().Single())
        Dim reset As Button = screen.ExternControl.Controls.OfType(Of CJaldetoButton)().Single()
        ' The counter shows the value that was read from the device's PB_COUNT.
        Assert.Equal("42", counter.Text)

        m_Env.Answer = DialogResult.No
        reset.PerformClick()
        ' Answering No leaves the reset command unwritten.
        Assert.False(m_Device.Store.ContainsKey("PB_RESET"))

        m_Env.Answer = DialogResult.Yes
        m_Device.Failing("PB_RESET") = 7
        reset.PerformClick()
        Assert.Contains("code 7", m_Env.Messages.Last())
        ' After the device's refusal with code 7, the button is enabled again so the user can
        ' retry.
        Assert.True(reset.Enabled)
    End Sub
End Class
