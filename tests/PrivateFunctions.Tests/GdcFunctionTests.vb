Imports System.IO
Imports Xunit
Imports GDC.Tools

''' <summary>
''' Each test calls a CValidation or CGDCDataModelUtils function directly, passing an argument array
''' and a TestEnvironment that collects reported messages. xUnit creates a new instance for every
''' test, so m_Env starts empty each time and Messages.Single() counts only that test's messages.
''' </summary>
Public Class GdcFunctionTests

    Private m_Env As New TestEnvironment

    ''' <summary>
    ''' Builds an argument that holds only a value; the tests use it both for marker words such as
    ''' SELECTOR_START and for literal operands.
    ''' </summary>
    Private Shared Function M(ByVal a_Value As String) As TestArgument
        Return New TestArgument(a_Value)
    End Function

    <Fact>
    Public Sub ParameterValidationShowsTheParametersWhoseDependenciesHold()
        ' Flow starts out readable but hidden, while level starts out visible and readable;
        ' validation has to move the visible flag between them.
        Dim flow As New TestArgument("1") With {.ID = "FLOW", .TreeItemFlags = TTreeItemFlags.tiReadable}
        Dim level As New TestArgument("1") With {.ID = "LEVEL", .TreeItemFlags = TTreeItemFlags.tiVisible Or TTreeItemFlags.tiReadable}
        ' The selector SEL holds 2. Each parameter is followed by its dependency, written as
        ' "selector;values": flow shows when SEL is 1 or 2, and level shows when SEL is 3.
        Dim args As IFunctionArgument() = {M("SELECTOR_START"), New TestArgument("2") With {.ID = "SEL"}, M("SELECTOR_END"),
                                           M("PARAMETER_START"), flow, M("SEL;1,2"), level, M("SEL;3"), M("PARAMETER_END")}
        ' Because 2 is in "1,2", flow gains tiVisible, and because 2 is not 3, level loses it;
        ' tiReadable stays set on both.
        Assert.True(CValidation.GDCParameterValidation(args, m_Env))
        Assert.Equal({TTreeItemFlags.tiVisible Or TTreeItemFlags.tiReadable, TTreeItemFlags.tiReadable}, {flow.TreeItemFlags, level.TreeItemFlags})

        ' "SEL3" has no semicolon between the selector and its values, so validation refuses the
        ' list and reports exactly one message.
        args(7) = M("SEL3")
        Assert.False(CValidation.GDCParameterValidation(args, m_Env))
        Assert.Contains("Error: Test versus single dependency", m_Env.Messages.Single())
    End Sub

    <Fact>
    Public Sub ValidationFunctionsRefuseWithTheirMessage()
        ' Under actEDIT_DEVICE every function below refuses; the second half of the test switches
        ' to an insert action, where ValidateCNumber succeeds.
        m_Env.CurrentAction = TCurrentAction.actEDIT_DEVICE
        ' The value 5 differs from the default value 6, which produces the first "Invalid device
        ' type" message; the second one in the expected list comes from ValidateCNumber.
        Assert.False(CValidation.IsCorrectHARTRevision({New TestArgument("5") With {.DefaultValue = "6"}}, m_Env))
        Dim cNumbers As IFunctionArgument() = {M("C1"), M("C2")}
        Assert.False(CValidation.ValidateCNumber(cNumbers, m_Env))
        Assert.False(CValidation.CheckCTProtection({M("129")}, m_Env))
        ' Both licence checks build their message as the third argument, then ": ", then the
        ' second argument, giving "Licence: Not licensed".
        Assert.False(CValidation.FunctionAllowed({M(""), M("Not licensed"), M("Licence")}, m_Env))
        Assert.False(CValidation.FunctionAllowed2({M("2"), M("Not licensed"), M("Licence")}, m_Env))
        Assert.Equal({"Invalid device type: The device type does not fit this DTM.", "Invalid device type: The device type does not fit this DTM.", "Locked: The parameter is locked for custody transfer.",
                      "Licence: Not licensed", "Licence: Not licensed"}, m_Env.Messages)

        m_Env.CurrentAction = TCurrentAction.TESTONLINE_ENTITIES_INSERT
        ' Under the insert action the check passes, and the first C-number's value is copied into
        ' the second argument.
        Assert.True(CValidation.ValidateCNumber(cNumbers, m_Env))
        Assert.Equal("C1", cNumbers(1).Value)
        Dim flags As New TestArgument("5")
        ' The second argument is a bit position, not a mask: 5 (0101) with bit 3 (value 8) set
        ' gives 13, whereas OR-ing 3 as a mask would give 7.
        Assert.True(CValidation.SetFlag({flags, M("3")}, m_Env))
        Assert.Equal(13, flags.IntValue)
    End Sub

    <Fact>
    Public Sub DataModelFunctionsCopyTheValueOfTheSelectedRow()
        ' A fresh random directory gives the function an XMLData\DTMDataModel.xml under AppPath,
        ' holding two SENSORS rows.
        m_Env.AppPath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(m_Env.AppPath, "XMLData"))
        File.WriteAllText(Path.Combine(m_Env.AppPath, "XMLData", "DTMDataModel.xml"),
                          "<DTMDataModel><SENSORS><Value>PT100</Value></SENSORS><SENSORS><Value>PT1000</Value></SENSORS></DTMDataModel>")
        Dim target As New TestArgument("0")
        ' The arguments are the selected value, the element name, the target, and then one
        ' argument per SENSORS row in file order: 385 for PT100 and 3851 for PT1000.
        Dim rows As IFunctionArgument() = {M("PT100"), M("SENSORS"), target, M("385"), M("3851")}
        ' Selecting PT1000, the second row, makes CopyDependentValue copy 3851 into the target.
        rows(0).Value = "PT1000"
        Assert.True(CGDCDataModelUtils.CopyDependentValue(rows, m_Env))
        Assert.Equal("3851", target.Value)
        target.Value = "3900"
        ' The reverse copy writes the target's 3900 into the argument of the selected row, which
        ' is rows(4).
        Assert.True(CGDCDataModelUtils.CopyValueToDependentObject(rows, m_Env))
        Assert.Equal("3900", rows(4).Value)

        ' No XMLData\DTMDataModel.xml was written directly under the temp directory, so the copy
        ' fails with one message.
        m_Env.AppPath = Path.GetTempPath()
        Assert.False(CGDCDataModelUtils.CopyDependentValue(rows, m_Env))
        Assert.Contains("DataModel.xml not found!", m_Env.Messages.Single())

        Dim modified As New TestArgument("") With {.ParameterFlags = TParameterFlags.acModified Or TParameterFlags.acVisible}
        ' Only acModified is cleared and acVisible is kept; the function returns an empty string.
        Assert.Equal("", CGDCDataModelUtils.ResetModifiedFlag({modified}, m_Env))
        Assert.Equal(TParameterFlags.acVisible, modified.ParameterFlags)
        ' The hex text is split into groups of four characters separated by spaces, and the short
        ' tail "4E" stays as its own group.
        Assert.Equal("0A1B 2C3D 4E", CGDCDataModelUtils.ByteArrayToHexString({M("1"), M("0A1B2C3D4E")}, m_Env))
        ' 2000 is divisible by 400, so it is a leap year; 1900 is divisible by 100 but not by 400,
        ' so it is not.
        Assert.Equal({True, False}, {CGDCDataModelUtils.leap_year(2000), CGDCDataModelUtils.leap_year(1900)})
    End Sub
End Class
