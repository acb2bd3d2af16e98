Imports Xunit
Imports JALDETO.Methods
Imports JALDETO.GUI.Controls

Public Class MeasuredValueTests

    ''' <summary>
    ''' One measured value's block: display option, value, range, unit, status and two more.
    ''' </summary>
    Private Shared Function Block(ByVal a_DisplayOption As String, ByVal a_Value As TestArgument, ByVal a_Status As TestArgument) As IFunctionArgument()
        ' Positions in a block: 0 display option, 1 value, 2 and 3 the range 0 to 40, 4 unit, 5
        ' status, 6 and 7 empty.
        Return {New TestArgument(a_DisplayOption), a_Value, New TestArgument("0"), New TestArgument("40"),
                New TestArgument("bar"), a_Status, New TestArgument(""), New TestArgument("")}
    End Function

    <Fact>
    Public Sub ShowsEachValueInTheViewItsDisplayOptionNames()
        Dim pressure As New TestArgument("12.5", "PV", "Pressure") With {.Edit = "%.1f", .Unit = "bar"}
        Dim status As New TestArgument("1", "PV_STATUS", "Status") With {.Class = TArgumentClass.combo, .RawDisplayList = {"0:good", "1:bad"}}
        Dim level As New TestArgument("30", "SV", "Level") With {.Edit = "%.2f"}
        ' The first argument comes before the blocks; two blocks of eight follow.
        Dim args As New List(Of IFunctionArgument) From {New TestArgument("MV")}
        args.AddRange(Block("0", pressure, status))
        ' The second block's display option 2 puts the level into the value bar, which shows 30 on
        ' the scale 0 to 40.
        args.AddRange(Block("2", level, New TestArgument("0")))
        Dim env As New TestEnvironment

        Using screen As New CMeasurementValue(args.ToArray(), env)
            ' Each value is formatted by its Edit: "%.1f" gives 12.5 and "%.2f" gives 30.00.
            Assert.Equal({"12.5", "30.00"}, Texts(screen, "tbx_Value"))
            Assert.Equal({"Pressure", "Level"}, Texts(screen, "lbl_Value"))
            ' The status is a combo argument, so its value "1" is shown through the display list
            ' as "bad".
            Assert.Equal("bad", Texts(screen, "tbx_Status")(0))
            Dim bar As CJaldetoValueBar = CType(screen.Controls.Find("CJaldetoValueBar1", True)(0), CJaldetoValueBar)
            Assert.Equal({0, 40, 30}, {bar.ScaleMin, bar.ScaleMax, bar.Value})

            ' After the update the new value goes through "%.1f" again: 13.26 shows as 13.3.
            pressure.Value = "13.26"
            screen.UpdateDataToExternalControl(args.ToArray(), env)
            Assert.Equal("13.3", Texts(screen, "tbx_Value")(0))
            Assert.True(screen.Close())
        End Using
    End Sub

    Private Shared Function Texts(ByVal a_Screen As Control, ByVal a_Name As String) As String()
        ' Find searches all child controls and returns every control of that name, one for each
        ' block, in block order.
        Return a_Screen.Controls.Find(a_Name, True).Select(Function(c) c.Text).ToArray()
    End Function
End Class
