Option Strict On
Option Explicit On

Imports System.Data
Imports MIDETRA.DTM.Model.DataServer

Namespace Model.ChannelModel

    ''' <summary>
    ''' Entries sorted by key that can also be read by position: Item(Integer) is the entry at
    ''' that position, or Nothing.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CEntryList
        Inherits SortedList

        Default Public Overloads ReadOnly Property Item(ByVal aIndex As Integer) As Object
            Get
                If aIndex < 0 OrElse aIndex >= Count Then Return Nothing
                Return GetByIndex(aIndex)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The channel model of a device: its module defaults (one per slot, in slot order), the
    ''' module type codes and the defaults of the parameter frame (BMCP).
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CChannelModule
        Public CfgDataDefaults As New CEntryList()
        Public CfgDataCodes As New CEntryList()
        Public BMCPDefaults As New CEntryList()
    End Class

End Namespace

Namespace Model.ChannelModel.Profibus

    ''' <summary>
    ''' The module default of one slot: its default module type, the parameter that selects the
    ''' module type and the IO channels that modules in this slot may have.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusModuleDefault
        Public ID As String
        Public ModuleSlot As Integer
        Public ModuleTypeID As String
        Public AssocParameter As String
        Public Children As New CEntryList()
    End Class

    ''' <summary>
    ''' A module type: its id, its configuration bytes (hex) and its description.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusModuleCode
        Public ID As String
        Public HexCode As String
        Public TypeD As String
    End Class

    ''' <summary>
    ''' The default value (hex) of one field of the parameter frame.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusBMCPDefault
        Public ID As String
        Public HexValue As String
    End Class

    ''' <summary>
    ''' A process channel of a slot: Name is its entry in the slot, ChannelName the name of the
    ''' DTM channel. It is active when the slot holds one of the module types in ActiveFor.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusIOChannel

        Public Enum eSignalType
            Input
            Output
        End Enum

        Public Name As String
        Public ChannelName As String
        Public DataType As String
        Public BitLength As Integer = -1
        Public SignalType As eSignalType
        Public Api As Integer
        Public Slot As Integer
        Public Index As Integer
        Public ActiveFor As String()

        Public Function IsActiveFor(ByVal aModuleTypeId As String) As Boolean
            Return Array.Exists(ActiveFor, Function(id As String) String.Compare(id, aModuleTypeId, True) = 0)
        End Function

        Public Overrides Function ToString() As String
            Return ChannelName
        End Function

    End Class

    ''' <summary>
    ''' The rows of a Profibus channel table. Column Kind tells the row's meaning:
    ''' BMCP_DEFAULT (ID, Value), MODULE_CODE (ID, HexCode, TypeD), MODULE_DEFAULT (ID, Slot,
    ''' ModuleTypeID, AssocParameter) and IO_CHANNEL (ID, ChannelName, Module, DataType,
    ''' BitLength, SignalType, Api, Slot, Index, ActiveFor = ";"-separated module type ids).
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusChannelBase
        Inherits CTrovisModelBase

        Public Sub New(ByVal aTable As DataTable)
            MyBase.New(aTable)
        End Sub

        Public Shared Shadows Function Create(ByVal aTable As DataTable) As CTrovisModelBase
            Return New CProfibusChannelBase(aTable)
        End Function

    End Class

    ''' <summary>
    ''' The channel model built from a Profibus channel table.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusChannelModule
        Inherits CChannelModule

        Public Shared Function Create(ByVal aDatabase As CTrovisModelBase) As CChannelModule
            Dim channelModule As New CProfibusChannelModule()
            Dim defaults As New Dictionary(Of String, CProfibusModuleDefault)
            For Each row As DataRow In aDatabase.Table.Rows
                Dim id As String = CTrovisModelBase.GetItem(row, "ID")
                Select Case CTrovisModelBase.GetItem(row, "Kind")
                    Case "BMCP_DEFAULT"
                        channelModule.BMCPDefaults.Add(id, New CProfibusBMCPDefault With {.ID = id, .HexValue = CTrovisModelBase.GetItem(row, "Value")})
                    Case "MODULE_CODE"
                        channelModule.CfgDataCodes.Add(id, New CProfibusModuleCode With {.ID = id, .HexCode = CTrovisModelBase.GetItem(row, "HexCode"), .TypeD = CTrovisModelBase.GetItem(row, "TypeD")})
                    Case "MODULE_DEFAULT"
                        Dim moduleDefault As New CProfibusModuleDefault With {.ID = id, .ModuleSlot = Integer.Parse(CTrovisModelBase.GetItem(row, "Slot")), _
                                                                               .ModuleTypeID = CTrovisModelBase.GetItem(row, "ModuleTypeID"), .AssocParameter = CTrovisModelBase.GetItem(row, "AssocParameter")}
                        defaults(id) = moduleDefault
                        channelModule.CfgDataDefaults.Add(moduleDefault.ModuleSlot.ToString("D4"), moduleDefault)
                End Select
            Next
            For Each row As DataRow In aDatabase.Table.Rows
                If CTrovisModelBase.GetItem(row, "Kind") = "IO_CHANNEL" Then
                    Dim channel As New CProfibusIOChannel With {.Name = CTrovisModelBase.GetItem(row, "ID"), .ChannelName = CTrovisModelBase.GetItem(row, "ChannelName"), _
                                                                 .DataType = CTrovisModelBase.GetItem(row, "DataType"), _
                                                                 .SignalType = CType([Enum].Parse(GetType(CProfibusIOChannel.eSignalType), CTrovisModelBase.GetItem(row, "SignalType"), True), CProfibusIOChannel.eSignalType), _
                                                                 .Api = CInt(Val(CTrovisModelBase.GetItem(row, "Api"))), .Slot = CInt(Val(CTrovisModelBase.GetItem(row, "Slot"))), _
                                                                 .Index = CInt(Val(CTrovisModelBase.GetItem(row, "Index"))), .ActiveFor = CTrovisModelBase.GetItem(row, "ActiveFor").Split(";"c)}
                    If CTrovisModelBase.GetItem(row, "BitLength") <> "" Then channel.BitLength = Integer.Parse(CTrovisModelBase.GetItem(row, "BitLength"))
                    defaults(CTrovisModelBase.GetItem(row, "Module")).Children.Add(channel.Name, channel)
                End If
            Next
            Return channelModule
        End Function

    End Class

End Namespace
