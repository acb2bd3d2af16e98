Option Strict On
Option Explicit On

Imports System.Data
Imports System.Globalization
Imports MIDETRA.DTM.Model.DataServer

Namespace Model.CommunicationModel

    ''' <summary>
    ''' The device data type of a command item, written as Name[:Encoding][:Length], e.g.
    ''' "Int16", "Float32", "Bit", "BitString:12", "String:ASCII:8", "Data:4". Values are sent
    ''' most significant byte first.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CCommandDataType

        Public Enum eDataType
            eDTUndefined
            eDTBit
            eDTByte
            eDTWord
            eDTInt8
            eDTInt16
            eDTInt32
            eDTFloat32
            eDTFloat64
            eDTBitString
            eDTString
            eDTData
        End Enum

        Public Enum eStringEncoding
            eSTRING_ASCII
            eSTRING_Dates
        End Enum

        Public DeviceType As eDataType = eDataType.eDTUndefined
        Public Encoding As eStringEncoding = eStringEncoding.eSTRING_ASCII
        ''' <summary>
        ''' The length given in the type (bytes; bits for BitString), or -1.
        ''' </summary>
        Public Length As Integer = -1

        Public ReadOnly Property IsBitType() As Boolean
            Get
                Return DeviceType = eDataType.eDTBit OrElse DeviceType = eDataType.eDTBitString
            End Get
        End Property

        ''' <summary>
        ''' The size in bits of a bit type; -1 when it is not fixed.
        ''' </summary>
        Public ReadOnly Property BitSizeOf() As Integer
            Get
                If DeviceType = eDataType.eDTBit Then Return 1
                Return Length
            End Get
        End Property

        ''' <summary>
        ''' The size in bytes; -1 when it is not fixed.
        ''' </summary>
        Public ReadOnly Property SizeOf() As Integer
            Get
                Select Case DeviceType
                    Case eDataType.eDTBit, eDataType.eDTByte, eDataType.eDTInt8
                        Return 1
                    Case eDataType.eDTWord, eDataType.eDTInt16
                        Return 2
                    Case eDataType.eDTInt32, eDataType.eDTFloat32
                        Return 4
                    Case eDataType.eDTFloat64
                        Return 8
                    Case eDataType.eDTBitString
                        If Length < 0 Then Return -1
                        Return (Length + 7) \ 8
                    Case Else
                        Return Length
                End Select
            End Get
        End Property

        Public Shared Function Parse(ByVal aText As String) As CCommandDataType
            Dim parts As String() = aText.Split(":"c)
            Dim dataType As New CCommandDataType()
            dataType.DeviceType = CType([Enum].Parse(GetType(eDataType), "eDT" & parts(0), True), eDataType)
            For i As Integer = 1 To parts.Length - 1
                If Char.IsDigit(parts(i)(0)) Then
                    dataType.Length = Integer.Parse(parts(i))
                Else
                    dataType.Encoding = CType([Enum].Parse(GetType(eStringEncoding), "eSTRING_" & parts(i), True), eStringEncoding)
                End If
            Next
            Return dataType
        End Function

        ''' <summary>
        ''' The bytes of a value (as invariant text) in this type.
        ''' </summary>
        Public Function Encode(ByVal aValue As String) As Byte()
            Select Case DeviceType
                Case eDataType.eDTBit, eDataType.eDTByte, eDataType.eDTInt8, eDataType.eDTWord, eDataType.eDTInt16, eDataType.eDTInt32
                    Dim value As Long = Long.Parse(aValue, CultureInfo.InvariantCulture)
                    Dim bytes(SizeOf - 1) As Byte
                    For i As Integer = 0 To bytes.Length - 1
                        bytes(i) = CByte((value >> (8 * (bytes.Length - 1 - i))) And &HFF)
                    Next
                    Return bytes
                Case eDataType.eDTFloat32
                    Return BigEndian(BitConverter.GetBytes(Single.Parse(aValue, CultureInfo.InvariantCulture)), 4)
                Case eDataType.eDTFloat64
                    Return BigEndian(BitConverter.GetBytes(Double.Parse(aValue, CultureInfo.InvariantCulture)), 8)
                Case eDataType.eDTString
                    Return System.Text.Encoding.ASCII.GetBytes(aValue.PadRight(Length).Substring(0, Length))
                Case Else
                    Return MIDETRA.DTM.FDT.Runtime.CRTConvStr.HexStrToByteArray(aValue, True)
            End Select
        End Function

        ''' <summary>
        ''' The value (as invariant text) of aCount bytes at aOffset.
        ''' </summary>
        Public Function Decode(ByVal aBytes As Byte(), ByVal aOffset As Integer, ByVal aCount As Integer) As String
            Dim data(aCount - 1) As Byte
            Array.Copy(aBytes, aOffset, data, 0, aCount)
            Select Case DeviceType
                Case eDataType.eDTBit, eDataType.eDTByte
                    Return data(0).ToString(CultureInfo.InvariantCulture)
                Case eDataType.eDTInt8
                    Return CSByte(If(data(0) > 127, CInt(data(0)) - 256, CInt(data(0)))).ToString(CultureInfo.InvariantCulture)
                Case eDataType.eDTWord
                    Return BitConverter.ToUInt16(BigEndian(data, 2), 0).ToString(CultureInfo.InvariantCulture)
                Case eDataType.eDTInt16
                    Return BitConverter.ToInt16(BigEndian(data, 2), 0).ToString(CultureInfo.InvariantCulture)
                Case eDataType.eDTInt32
                    Return BitConverter.ToInt32(BigEndian(data, 4), 0).ToString(CultureInfo.InvariantCulture)
                Case eDataType.eDTFloat32
                    Return BitConverter.ToSingle(BigEndian(data, 4), 0).ToString("R", CultureInfo.InvariantCulture)
                Case eDataType.eDTFloat64
                    Return BitConverter.ToDouble(BigEndian(data, 8), 0).ToString("R", CultureInfo.InvariantCulture)
                Case eDataType.eDTString
                    Return System.Text.Encoding.ASCII.GetString(data).TrimEnd(" "c, Chr(0))
                Case Else
                    Return MIDETRA.DTM.FDT.Runtime.CRTConvStr.ByteArrayToHexStr(data, False)
            End Select
        End Function

        ''' <summary>
        ''' Turns the first aCount bytes of a little-endian number around (and back).
        ''' </summary>
        Private Shared Function BigEndian(ByVal aBytes As Byte(), ByVal aCount As Integer) As Byte()
            Dim result(aCount - 1) As Byte
            Array.Copy(aBytes, result, aCount)
            If BitConverter.IsLittleEndian Then Array.Reverse(result)
            Return result
        End Function

    End Class

    ''' <summary>
    ''' One item of a command: a parameter and its data type in the command's data.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CCommandItem
        Public ParameterName As String
        Public DataType As CCommandDataType
    End Class

    ''' <summary>
    ''' A device command: its address (HART command number, or DPV1 "slot,index"), whether it
    ''' reads or writes, and the parameters of its data in order.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CCommand
        Public Name As String
        Public Address As String
        Public IsRead As Boolean
        Public IsWrite As Boolean
        ''' <summary>
        ''' The command runs a device function: only the private function whose arguments are its
        ''' parameters writes it, a download does not.
        ''' </summary>
        Public FunctionOnly As Boolean
        Public Items As New List(Of CCommandItem)

        Public Function Contains(ByVal aParameterName As String) As Boolean
            Return Items.Exists(Function(i As CCommandItem) i.ParameterName = aParameterName)
        End Function
    End Class

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CCommandList
        Inherits List(Of CCommand)
    End Class

    ''' <summary>
    ''' The commands of a device, from a command table with the columns ID, Address, Direction
    ''' (Read, Write or ReadWrite), Items (";"-separated Parameter:Type, see CCommandDataType) and
    ''' FunctionOnly ("true" for a command that runs a device function).
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CTrovisCommunicationModule
        Inherits CTrovisModelBase

        Private m_Commands As New CCommandList()

        Public Sub New(ByVal aTable As DataTable)
            MyBase.New(aTable)
        End Sub

        Public ReadOnly Property Commands() As CCommandList
            Get
                Return m_Commands
            End Get
        End Property

        Public Shared Shadows Function Create(ByVal aDatabase As CTrovisModelBase) As CTrovisModelBase
            Dim communicationModule As New CTrovisCommunicationModule(aDatabase.Table)
            For Each row As DataRow In aDatabase.Table.Rows
                Dim direction As String = GetItem(row, "Direction")
                Dim command As New CCommand With {.Name = GetItem(row, "ID"), .Address = GetItem(row, "Address"), _
                                                  .IsRead = direction.StartsWith("Read"), .IsWrite = direction.EndsWith("Write"), _
                                                  .FunctionOnly = GetItem(row, "FunctionOnly") = "true"}
                For Each item As String In GetItem(row, "Items").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim separator As Integer = item.IndexOf(":"c)
                    command.Items.Add(New CCommandItem With {.ParameterName = item.Substring(0, separator), .DataType = CCommandDataType.Parse(item.Substring(separator + 1))})
                Next
                communicationModule.Commands.Add(command)
            Next
            Return communicationModule
        End Function

    End Class

End Namespace

Namespace Model.CommunicationModel.Profibus

    ''' <summary>
    ''' The rows of a Profibus command table.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusCommunicationBase
        Inherits CTrovisModelBase

        Public Sub New(ByVal aTable As DataTable)
            MyBase.New(aTable)
        End Sub

        Public Shared Shadows Function Create(ByVal aTable As DataTable) As CTrovisModelBase
            Return New CProfibusCommunicationBase(aTable)
        End Function

    End Class

    ''' <summary>
    ''' Reads the data type of a Profibus command item or channel.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusCommandDesc
        Public Function Parse(ByVal aText As String) As CCommandDataType
            Return CCommandDataType.Parse(aText)
        End Function
    End Class

End Namespace
