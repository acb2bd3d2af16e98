Imports System.Globalization
Imports Xunit
Imports GDC.Methods

''' <summary>
''' Builds the simulation screens, clicks their button, and checks what TestCommunication.Store
''' recorded as written, or which message was reported.
''' </summary>
Public Class GdcSimulationTests

    Private m_Device As New TestCommunication
    Private m_Env As New TestEnvironment With {.Communication = m_Device}
    ''' <summary>
    ''' This is the command argument the simulation value is written through; Store gains a SIM_CMD
    ''' key only once a write has happened.
    ''' </summary>
    Private m_SimCmd As New TestArgument("0", "SIM_CMD")

    Private Shared Function M(ByVal a_Value As String) As TestArgument
        Return New TestArgument(a_Value)
    End Function

    ''' <summary>
    ''' One simulation value (ID 12) for selector value 2: a temperature of 10, sent as SIM_CMD.
    ''' </summary>
    Private Function Args(ByVal a_Conversion As TestArgument, ByVal a_Continuously As String) As IFunctionArgument()
        ' The value argument (ID 12, value 10) is followed by its caption key, "VALUE", the format
        ' "%.1f", the conversion argument, the command and the continuously flag.
        Return {M("SELECTOR_START"), New TestArgument("2") With {.ID = "SEL"}, M("SELECTOR_END"), M("SIMULATION_START"),
                M("DEPENDENCY_START"), M("SEL;2"), M("DEPENDENCY_END"), M("SIM_VALUE_START"),
                New TestArgument("10", "SIM_PV", "Temperature") With {.ID = "12"}, M("CAP_SimTemperature"), M("VALUE"), M("%.1f"), a_Conversion, m_SimCmd, M(a_Continuously),
                M("SIMULATION_END")}
    End Function

    Private Shared Function Find(Of T As Control)(ByVal a_Screen As IExternGUIControl, ByVal a_Name As String) As T
        ' Takes the first control with that name at any depth; it throws if no such control
        ' exists.
        Return CType(a_Screen.ExternControl.Controls.Find(a_Name, True)(0), T)
    End Function

    Private Shared Function Entry(ByVal a_Screen As IExternGUIControl) As TextBox
        Return Find(Of Control)(a_Screen, "CParameterControl").Controls.OfType(Of TextBox)().Single()
    End Function

    <Fact>
    Public Sub SimulationIsNotSentWhenCancelledAndShowsTheDevicesRefusal()
        Dim screen As IExternGUIControl = CMethods.GDCSimulation(Args(M("1"), "False"), m_Env)
        Dim start As Button = Find(Of Button)(screen, "SimulationButton")
        ' Cancelling the confirmation leaves the command unwritten.
        m_Env.Answer = DialogResult.Cancel
        start.PerformClick()
        Assert.False(m_Device.Store.ContainsKey("SIM_CMD"))

        m_Env.Answer = DialogResult.OK
        ' The user confirms, but the device refuses the write with code 16, and the response code
        ' appears in the last message.
        m_Device.Failing("SIM_CMD") = 16
        start.PerformClick()
        Assert.Contains("Response Code: 16", m_Env.Messages.Last())
    End Sub

    <Fact>
    Public Sub Simulation2ShowsTheValueInTheUnitOfItsConversionAndRefusesAnInvalidOne()
        ' The table's header row is followed by unit 32 with factor 1 and unit 33 with factor 0.5;
        ' the unit argument selects 33.
        m_Env.RawTables("UNIT_CONVERSION") = {{"UnitCode", "Factor", "Offset"}, {"32", "1", "0"}, {"33", "0.5", "0"}}
        Dim unit As New TestArgument("33", "PV_UNIT") With {.ID = "PV_UNIT"}
        Dim screen As IExternGUIControl = CMethods.GDCSimulation2(Args(unit, "False"), m_Env)
        Dim start As Button = Find(Of Button)(screen, "SimulationButton")
        ' The shown value is the stored value divided by the unit's factor: 10 / 0.5 = 20,
        ' formatted by "%.1f" as "20.0".
        Assert.Equal("20.0", Entry(screen).Text)

        ' "5O" ends in the letter O, so it does not parse as a number; the value is refused and
        ' nothing is sent.
        Entry(screen).Text = "5O"
        start.PerformClick()
        Assert.Equal("Simulation: The simulation value is not valid.", m_Env.Messages.Single())
        Assert.False(m_Device.Store.ContainsKey("SIM_CMD"))

        Entry(screen).Text = "50"
        start.PerformClick()
        ' The entered 50 is converted back by multiplying with the factor: 50 × 0.5 = 25.
        Assert.Equal("25", m_Device.Store("SIM_CMD"))
    End Sub
End Class
