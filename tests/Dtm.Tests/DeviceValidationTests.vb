Imports Xunit
Imports JALDETO.DeviceValidation

Public Class DeviceValidationTests

    <Fact>
    Public Sub DeviceCheckRefusesAnotherDeviceByName()
        Dim env As New TestEnvironment
        ' The first two arguments match, so the check passes and shows no message.
        Assert.True(DeviceValidation.DeviceCheck({New TestArgument("17"), New TestArgument("17"), New TestArgument("ha45d601")}, env))
        Assert.Empty(env.Messages)
        ' Different first two arguments fail the check; the message is recorded as "caption:
        ' text", with the device name from the third argument.
        Assert.False(DeviceValidation.DeviceCheck({New TestArgument("17"), New TestArgument("18"), New TestArgument("ha45d601")}, env))
        Assert.Equal({"Device check: The connected device is not a ha45d601."}, env.Messages)
    End Sub

    <Fact>
    Public Sub ManufacturerCheckRefusesAnotherManufacturerInTheDtmsLanguage()
        ' The environment's language "de" selects the German text; the caption is the manufacturer
        ' name from the third argument.
        Dim env As New TestEnvironment With {.Language = "de"}
        Assert.False(DeviceValidation.ManufacturerCheck({New TestArgument("42"), New TestArgument("69"), New TestArgument("Northwind")}, env))
        Assert.Equal({"Northwind: Das angeschlossene Gerät ist nicht von Northwind."}, env.Messages)
    End Sub
End Class
