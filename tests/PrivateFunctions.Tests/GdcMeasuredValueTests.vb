Imports Xunit
Imports GDC.Methods
Imports ZedGraph

''' <summary>
''' Builds the measured-value and trend screens with TestCommunication standing in for the device;
''' each test ends with Close, which returns whether the screen actually closed.
''' </summary>
Public Class GdcMeasuredValueTests

    Private m_Device As New TestCommunication
    Private m_Env As New TestEnvironment With {.Communication = m_Device}
    ''' <summary>
    ''' One selector argument with value 2 is shared by every array that Args builds, so a test can
    ''' change the selector through m_Selector.
    ''' </summary>
    Private m_Selector As New TestArgument("2", "SEL") With {.ID = "SEL"}

    Private Shared Function M(ByVal a_Value As String) As TestArgument
        Return New TestArgument(a_Value)
    End Function

    ''' <summary>
    ''' Two measured values: pressure when the selector is 1, level when it is 2 or 3.
    ''' </summary>
    Private Function Args(ByVal a_SecondDependency As String) As IFunctionArgument()
        ' The selector block is followed by two measured values, each with a dependency block and
        ' then a MEAS_VALUE block; only the second dependency comes from the caller.
        Return {M("MV"), M("SELECTOR_START"), m_Selector, M("SELECTOR_END"), M("MV_START"),
                M("DEPENDENCY_START"), M("SEL;1"), M("DEPENDENCY_END"), M("MEAS_VALUE_START"),
                M("0"), New TestArgument("12.5", "PV", "Pressure"), M("0"), M("40"), M("bar"), M("0"), M(""), M(""),
                M("DEPENDENCY_START"), M(a_SecondDependency), M("DEPENDENCY_END"), M("MEAS_VALUE_START"),
                M("0"), New TestArgument("3.5", "SV", "Level") With {.Unit = "m"}, M("0"), M("10"), M("m"), M("0"), M(""), M(""), M("MV_END")}
    End Function

    ''' <summary>
    ''' Find with searchAllChildren set to True collects every control of that name at any depth, so
    ''' the result lists the value labels that are shown.
    ''' </summary>
    Private Shared Function Texts(ByVal a_Screen As Control, ByVal a_Name As String) As String()
        Return a_Screen.Controls.Find(a_Name, True).Select(Function(c) c.Text).ToArray()
    End Function

    <Fact>
    Public Sub MeasuredValuesReportADependencyOnASelectorThatTheListLacks()
        ' With SEL at 2 the pressure value (SEL;1) stays hidden. The level value depends on OTHER,
        ' which the selector block lacks, yet it is still shown while the error is reported.
        Dim screen As IExternGUIControl = CMethods.GDCMeasuredValues(Args("OTHER;2"), m_Env)
        Assert.Equal({"Level"}, Texts(screen.ExternControl, "lbl_Value"))
        Assert.Equal("Error in the DTM's data: The selector OTHER is not in the function's arguments.", m_Env.Messages.Single())
        Assert.True(screen.Close())
    End Sub

    <Fact>
    Public Sub MeasuredValues2TakeTheSelectorsAtHandWhenTheDeviceRefuses()
        ' Reading SEL from the device fails with code 16, so the screen falls back to the
        ' argument's value 3, which satisfies "SEL;2,3".
        m_Device.Failing("SEL") = 16
        m_Selector.Value = "3"
        Dim screen As IExternGUIControl = CMethods.GDCMeasuredValues2(Args("SEL;2,3"), m_Env)
        Assert.Equal({"Level"}, Texts(screen.ExternControl, "lbl_Value"))
        Assert.Contains("code 16", m_Env.Messages.Single())
        Assert.True(screen.Close())
    End Sub

    Private Shared Function Curves(ByVal a_Screen As IExternGUIControl) As String()
        ' Curve labels are the value's name followed by its unit in brackets, for example "Level
        ' [m]".
        Return FindChart(a_Screen.ExternControl).GraphPane.CurveList.Select(Function(c) c.Label.Text).ToArray()
    End Function

    Private Shared Function FindChart(ByVal a_Control As Control) As ZedGraphControl
        If TypeOf a_Control Is ZedGraphControl Then Return CType(a_Control, ZedGraphControl)
        ' A depth-first search that returns the first ZedGraphControl found, or Nothing if the
        ' tree holds none.
        Return a_Control.Controls.Cast(Of Control)().Select(AddressOf FindChart).FirstOrDefault(Function(c) c IsNot Nothing)
    End Function

    <Fact>
    Public Sub TrendViewer2AsksBeforeItClosesDuringTheFirstReading()
        m_Device.Store("SEL") = "2"
        m_Device.Store("PV") = "1"
        m_Device.Store("SV") = "2"
        ' Hold keeps the device's answers back until Release is called, so the first reading is
        ' still running when Close is called below.
        m_Device.Hold = True
        m_Env.PrivateDialogEnabled = True
        Dim screen As IExternGUIControl = CMethods.GDCTrendViewer2(Args("SEL;2"), m_Env)
        Assert.Equal({"Level [m]"}, Curves(screen))
        ' The chart's parent stays disabled while the first reading is in progress.
        Assert.False(FindChart(screen.ExternControl).Parent.Enabled)
        ' With PrivateDialogEnabled set, Close asks before closing; answering No keeps the screen
        ' open and reports that values are still being read.
        m_Env.Answer = DialogResult.No
        Assert.False(screen.Close())
        Assert.Contains("still being read", m_Env.Messages.Single())

        ' Release lets the answers through, which ends the reading, enables the chart again and
        ' lets Close succeed without asking.
        m_Device.Release()
        Assert.True(FindChart(screen.ExternControl).Parent.Enabled)
        Assert.True(screen.Close())
    End Sub
End Class
