Imports ConversionPlugin.Contract.HART
Imports HMI.Core.Infrastructure.Interfaces
Imports HMI.Runtime.Utils
Imports HMI.Runtime.Utils.Infrastructure
Imports NE107.Business.Configuration
Imports NE107.Business.Payload
Imports NE107.Contract
Imports Xunit

''' <summary>
''' The WPF plug-ins of the ha45B900 DTM as the frame stand-in opens them: the function's link calls
''' the FDT1 loader (034), whose holder keeps the context built from the DTM's arguments; the
''' contract of the plug-in's bus is looked up as the loader looks it up. The plug-ins' views need
''' WPF, which Mono lacks.
''' </summary>
Public Class HmiPluginTests

    Private Shared Function Open(Of T)(ByVal a_Rig As FrameRig, ByVal a_FunctionId As String, ByRef a_Context As IContext) As T
        Assert.Contains(a_FunctionId, a_Rig.Frame.FunctionIds)
        Dim holder As HMI.Runtime.FDT1.Fdt1PluginHolder = Assert.IsType(Of HMI.Runtime.FDT1.Fdt1PluginHolder)(a_Rig.Open(a_FunctionId))
        a_Context = holder.PluginIdentifier.Context
        a_Context.HmiContract = New HmiContractProvider().GetContract(GetType(T), New HmiContractContext(a_Context.Arguments, a_Context.Environment, a_Context.TextTable), holder.PluginIdentifier.HmiContractAssemblyName)
        Return Assert.IsAssignableFrom(Of T)(a_Context.HmiContract)
    End Function

    <Fact>
    Public Sub ConversionTable_OpensWithArgumentsThatTheHartContractAccepts()
        Using rig As New FrameRig("IPAQX530_HART_FDT12.DtmMain", "ha45B900")
            Dim context As IContext = Nothing
            Dim contract As IHartHmiContract = Open(Of IHartHmiContract)(rig, "CONVERSION_TABLE", context)

            Assert.Equal({"EMF", "Resistance", "Percent"}, contract.SensorUnits.Select(Function(c) c.Name))
            Assert.Equal({"3", "36", "45", "12.5"}, {contract.Table.ReadingEntryCount.Value, contract.Table.SensorUnit.Value, contract.Table.OutputUnit.Value, contract.CurrentSensorValue.Value})
            ' A unit's name is a text of the DTM's dictionary.
            Assert.Equal("mV", context.TextTable.GetText(contract.SensorUnits.First().Units.First().Name))
        End Using
    End Sub

    <Fact>
    Public Sub NE107Status_OpensWithTheHartContract_AndShowsTheDeviceStatus()
        Using rig As New FrameRig("IPAQX530_HART_FDT12.DtmMain", "ha45B900")
            Dim context As IContext = Nothing
            Dim contract As IHARTNE107Contract = Open(Of IHARTNE107Contract)(rig, "NE107_STATUS", context)
            ' As the info panel (EntryPointInfo) sets up its status.
            Dim info As New StatusInfo(context.CommunicationBus, True, contract.IsCompressionEnabled)
            PayloadInitializer.Initialize(info, contract.Config, context.Environment)
            Dim config As NE107Config = ConfigFactory.CreateStatusConfig(context.CommunicationBus)
            config.Initialize("NE107", context, info)
            config.Clock.Stop()

            rig.Device.Commands(48) = {0, 1}
            config.StateMachine.Run()
            Assert.True(FrameRig.WaitFor(Function() info.MeasurementValueMeaningful()))
            Assert.Equal({"Maintenance required", "Maintenance"}, {info.GetRaisedCategories().Single().Label, info.GetRaisedGroups().Single().Label})
            Dim measured As NE107.Business.Bus.MeasurementArgs = CType(config.Arguments, NE107.Business.Bus.NE107Args).SelectedMeasurement
            Assert.Equal({"Sensor value", "12.5", "mV"}, {measured.ValueMeasurement.Label, measured.ValueMeasurement.Value, context.TextTable.GetText(measured.AvailableUnits.First(Function(u) u.Value = measured.UnitValue.Value).Name)})
            Assert.Equal("No status while offline", context.TextTable.GetText("$NE107_LABEL_IDENT_UPDATEBLOCKED"))
        End Using
    End Sub
End Class
