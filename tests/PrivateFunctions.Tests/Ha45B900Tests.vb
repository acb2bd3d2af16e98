Imports Xunit
Imports VALMERIA.HART.FDT12.DTMFunctions.PrFunc_ha45B900

''' <summary>
''' Creates the ha45B900 screens through their (arguments, environment) constructors, as the runtime
''' does, and drives them against TestCommunication.
''' </summary>
Public Class Ha45B900Tests

    Private m_Device As New TestCommunication
    Private m_Env As New TestEnvironment With {.Communication = m_Device}

    Private Shared Function M(ByVal a_Value As String) As TestArgument
        Return New TestArgument(a_Value)
    End Function

    ''' <summary>
    ''' The device answers each request only when Answer is called, as a device on a bus does.
    ''' </summary>
    Private Sub AnswerLater()
        m_Device.Hold = True
        ' Each handler sets Hold again after its event, so one Release lets exactly one answer
        ' through and the next request waits again.
        AddHandler m_Device.ReadAsyncEvent, Sub(a) m_Device.Hold = True
        AddHandler m_Device.WriteAsyncEvent, Sub(a) m_Device.Hold = True
        AddHandler m_Device.ErrorAsyncEvent, Sub(a) m_Device.Hold = True
    End Sub

    ''' <summary>
    ''' The screen as the runtime creates a class that a function link names.
    ''' </summary>
    Private Function Open(ByVal a_Type As Type, ByVal ParamArray a_args() As IFunctionArgument) As Control
        ' CreateInstance throws MissingMethodException if the type has no constructor that takes
        ' the argument array and the environment.
        Return CType(Activator.CreateInstance(a_Type, New Object() {a_args, m_Env}), Control)
    End Function

    Private Function ResetArgs() As IFunctionArgument()
        Dim header As String() = {"FUNC_SCOPE", "FUNC_CHANNEL", "FUNC_CODE", "FUNC_STEP", "FUNC_STATE", "FUNC_TIME"}
        ' These values make the device look idle; the refusal test checks later that FUNC_CODE is
        ' still 251, meaning it was never written.
        Dim idle As String() = {"251", "250", "251", "251", "0", "0"}
        For i As Integer = 0 To 5
            m_Device.Store(header(i)) = idle(i)
        Next
        ' The headline is followed by one argument per FUNC_* item, each starting at "0", and then
        ' the reset's caption key, the button key, "3" and "100".
        Return {M("Reset.Headline")}.Concat(header.Select(Function(item) New TestArgument("0", item))).Concat(
               {M("Reset.FactoryReset"), M("Reset.Button"), M("3"), M("100")}).ToArray()
    End Function

    <Fact>
    Public Sub ResetIsReadyAgainWhenTheDeviceRefusesTheFunction()
        AnswerLater()
        Dim screen As Control = Open(GetType(ResetFunction), ResetArgs())
        Dim progress As ProgressBar = CType(screen.Controls.Find("ProgressBar1", True)(0), ProgressBar)
        Dim reset As Button = CType(screen.Controls.Find("Button1PerformReset", True)(0), Button)
        m_Env.Answer = DialogResult.Yes
        reset.PerformClick()
        ' The first released answer brings the progress bar to 100.
        m_Device.Release()
        Assert.Equal(100, progress.Value)
        ' The next request on FUNC_CODE fails with code 16, which re-enables the button, resets
        ' the progress bar to 0 and reports the code.
        m_Device.Failing("FUNC_CODE") = 16
        m_Device.Release()
        Assert.True(reset.Enabled)
        Assert.Equal(0, progress.Value)
        Assert.EndsWith("code 16", m_Env.Messages.Last())
    End Sub

    <Fact>
    Public Sub ResetLeavesARunningFunctionWhenTheUserSaysSo()
        AnswerLater()
        m_Env.PrivateDialogEnabled = True
        Dim args As IFunctionArgument() = ResetArgs()
        ' A FUNC_STATE of 3 makes the reset ask whether to end the function that is running in the
        ' device.
        m_Device.Store("FUNC_STATE") = "3"
        Dim screen As Control = Open(GetType(ResetFunction), args)
        Dim reset As Button = CType(screen.Controls.Find("Button1PerformReset", True)(0), Button)
        m_Env.Answer = DialogResult.Yes
        reset.PerformClick()
        ' Answering No to that question leaves the running function alone, so the button is
        ' enabled again and FUNC_CODE keeps its stored 251.
        m_Env.Answer = DialogResult.No
        m_Device.Release()
        ' Substring(2) drops the message's first two characters, so only the question's text is
        ' compared.
        Assert.Equal("Another function is running in the device. End it?", m_Env.Messages.Last().Substring(2))
        Assert.True(reset.Enabled)
        Assert.Equal("251", m_Device.Store("FUNC_CODE"))
    End Sub

    <Fact>
    Public Sub OneCommandResetShowsTheDevicesRefusalAndIsOffWithoutDevice()
        Dim session As New TestArgument("1", "EDIT_SESSION")
        Dim args As IFunctionArgument() = {M("Reset.Headline"), M("Reset.EditSession"), M("Reset.Button"), M("msg_DeviceIsNotConnected"), session, M("Reset.EditSessionHelp")}
        Dim screen As Control = Open(GetType(COneCommandReset), args)
        Dim reset As Button = CType(screen.Controls.Find("Button1PerformReset", True)(0), Button)
        Assert.Equal("Reset", reset.Text)
        m_Env.Answer = DialogResult.Yes
        ' The device refuses the EDIT_SESSION write with code 32, which appears in the last
        ' message.
        m_Device.Failing("EDIT_SESSION") = 32
        reset.PerformClick()
        Assert.Contains("code 32", m_Env.Messages.Last())

        ' Without communication the screen opens disabled and reports that the device is not
        ' connected; the message starts with ": ".
        m_Env.Communication = Nothing
        Dim offline As Control = Open(GetType(COneCommandReset), args)
        Assert.False(offline.Enabled)
        Assert.Equal(": The device is not connected.", m_Env.Messages.Last())
    End Sub

    <Fact>
    Public Sub UnitConversionConvertsLengthsAndTheirTrackingVelocity()
        ' Units 17708 and 17268 have factor 1, while 17709 and 17400 have factor 0.25.
        m_Env.RawTables("UNIT_CONVERSION") = {{"UnitCode", "Factor", "Offset"}, {"17708", "1", "0"}, {"17709", "0.25", "0"},
                                               {"17268", "1", "0"}, {"17400", "0.25", "0"}}
        ' Each group holds the current unit, the new unit and the value.
        Dim length As TestArgument() = {M("17708"), M("17709"), M("2.5")}
        Dim velocity As TestArgument() = {M("17268"), M("17268"), M("0.5")}
        Dim args As IFunctionArgument() = length.Concat({M("LENGTH_END")}).Concat(velocity).Concat({M("VELOCITY_END")}).ToArray()
        ' The length goes 2.5 × 1 / 0.25 = 10 in 17709. The velocity follows to 17400, so 0.5 × 1
        ' / 0.25 = 2.
        Assert.True(CUnitConversionWithTrackingVelocity.DoSimpleUnitConversionWithVelocity(args, m_Env))
        Assert.Equal({"17709", "10", "17400", "2"}, {length(0).Value, length(2).Value, velocity(0).Value, velocity(2).Value})

        ' 17711 is not in the table, so the conversion fails and leaves both values and the
        ' velocity's new unit as they were.
        length(1).Value = "17711"
        Assert.False(CUnitConversionWithTrackingVelocity.DoSimpleUnitConversionWithVelocity(args, m_Env))
        Assert.Equal({"10", "17268", "2"}, {length(2).Value, velocity(1).Value, velocity(2).Value})
        ' The after-upload variant copies each group's new unit into its current unit: 17711 for
        ' the length and 17268 for the velocity.
        Assert.True(CUnitConversionWithTrackingVelocity.DoSimpleUnitConversionAfterUploadWithVelocity(args, m_Env))
        Assert.Equal({"17711", "17268"}, {length(0).Value, velocity(0).Value})
    End Sub

    <Fact>
    Public Sub CopyParameterValueTakesTwoArgumentsOnly()
        ' Assert.Throws(Of Exception) passes only when exactly System.Exception is thrown, not a
        ' subclass of it.
        Assert.Throws(Of Exception)(Sub() SimpleHelpFunctions.CopyParameterValue({M("TT-1")}, m_Env))
    End Sub
End Class
