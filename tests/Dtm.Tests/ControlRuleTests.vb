Imports Xunit
Imports JALDETO.GUI.Controls
Imports JALDETO.Conversion

Public Class ControlRuleTests

    <Fact>
    Public Sub ParameterControlShowsTheConvertedValueAndTakesAnEntryBack()
        ' Conversion 100 scales the value for display and back: 0.255 × 100 shows as 25.5, and an
        ' entry of 50 is stored as 50 / 100 = 0.5.
        Dim control As New CParameterControl With {.Conversion = 100, .Edit = "-1"}
        control.FuncArg = New TestArgument("0.255", "", "Flow") With {.Unit = "%"}
        Dim entry As TextBox = control.Controls.OfType(Of TextBox)().Single()
        Assert.Equal({"Flow", "%", "25.5"}, {control.Caption, control.Unit, entry.Text})

        ' Counts the DataChangedByUser raisings; setting the text box's Text counts as a user
        ' entry here.
        Dim changes As Integer = 0
        AddHandler control.DataChangedByUser, Sub(sender) changes += 1
        entry.Text = "50"
        Assert.Equal({"0.5", "1"}, {control.Value, changes.ToString()})
        ' "5O" holds a letter O, so it is no number: the control goes to the ERROR state and keeps
        ' the last good value 0.5 without raising another change.
        entry.Text = "5O"
        Assert.Equal(CParameterControl.e_DataState.ERROR, control.DataState)
        Assert.Equal({"0.5", "1"}, {control.Value, changes.ToString()})
    End Sub

    <Fact>
    Public Sub ParameterControlOffersTheChoicesOfItsArgument()
        Dim control As New CParameterControl With {.ControlType = CParameterControl.e_ParamType.Combo}
        ' Each display list entry is "value:text"; the value "1" selects "Default units", and
        ' picking index 0 sets the argument back to 0.
        control.FuncArg = New TestArgument("1") With {.RawDisplayList = {"0:Display units", "1:Default units"}}
        Dim choice As ComboBox = control.Controls.OfType(Of ComboBox)().Single()
        Assert.Equal("Default units", choice.Text)
        choice.SelectedIndex = 0
        Assert.Equal(0, control.IntValue)
    End Sub

    <Fact>
    Public Sub ProgressBarGoesOnBackAndCancelsWithTheButtonAsSender()
        ' With two steps, Next goes 0 → 1 → 2, Back returns to 1 and Cancel resets to 0; the
        ' button that caused each change is the sender, named by its translator key.
        Dim bar As New CJaldetoProgressBar With {.Steps = 2}
        Dim changes As New List(Of String)
        AddHandler bar.StateChanged, Sub(sender, state) changes.Add(If(sender Is Nothing, "-", sender.TranslatorKey) & " " & state)
        bar.NextButton.PerformClick()
        bar.NextButton.PerformClick()
        bar.BackButton.PerformClick()
        bar.CancelButton.PerformClick()
        ' After Cancel the bar is at state 0, where Back is disabled.
        Assert.False(bar.BackButtonEnabled)
        ' A state set in code raises StateChanged with no sender, logged as "-"; Next from the
        ' last state 2 then wraps to 0.
        bar.State = 2
        bar.NextButton.PerformClick()
        Assert.Equal({"CAP_BtnNext 1", "CAP_BtnNext 2", "CAP_BtnBack 1", "CAP_BtnCancel 0", "- 2", "CAP_BtnNext 0"}, changes)
    End Sub

    <Fact>
    Public Sub UnitConversionKeepsTheQuantityAndTakesTheSelectedUnit()
        Dim env As New TestEnvironment
        ' Row 0 names the columns; each further row gives a unit code with its factor and offset.
        env.RawTables(CUnitConversion.UNIT_TABLE) = {{"UnitCode", "Factor", "Offset"}, {"32", "1", "273.15"}, {"35", "1", "0"}, {"45", "1", "0"}, {"47", "0.0254", "0"}}
        ' Arguments are current unit, target unit and value: 20 in unit 32 becomes 20 × 1 + 273.15
        ' = 293.15 in unit 35, and the first argument takes the target unit.
        Dim args() As IFunctionArgument = {New TestArgument("32"), New TestArgument("35"), New TestArgument("20")}
        Assert.True(CUnitConversionFactorOffset.DoUnitConversion(args, env))
        Assert.Equal({"35", "293.15"}, args.Select(Function(a) a.Value).Skip(1).ToArray())
        Assert.Equal(35, args(0).IntValue)

        ' Unit 45 has factor 1 and unit 47 factor 0.0254, so 0.254 becomes 0.254 / 0.0254 = 10.
        args = {New TestArgument("45"), New TestArgument("47"), New TestArgument("0.254")}
        Assert.True(CUnitConversion.DoUnitConversion(args, env))
        Assert.Equal(10, args(2).DoubleValue, 9)

        ' Unit 99 is not in the table: the conversion fails and leaves the unit and the value as
        ' they were.
        args = {New TestArgument("45"), New TestArgument("99"), New TestArgument("1")}
        Assert.False(CUnitConversion.DoUnitConversion(args, env))
        Assert.Equal({"45", "1"}, {args(0).Value, args(2).Value})
    End Sub
End Class
