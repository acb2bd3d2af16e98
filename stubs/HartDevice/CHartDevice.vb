' Stand-in for a HART field device (hardware, not rebuilt): a store of command data. A request
' without data reads the command's data, a request with data stores it (and is echoed), as
' HART device-specific read/write commands do.
Imports System.IO

Public Class CHartDevice

    ''' <summary>
    ''' HART response code of a command that the device does not know.
    ''' </summary>
    Public Const RC_COMMAND_NOT_IMPLEMENTED As Byte = 64

    ''' <summary>
    ''' The data of each command number.
    ''' </summary>
    Public ReadOnly Commands As New Dictionary(Of Integer, Byte())

    ''' <summary>
    ''' The response code with which the device refuses a command (a device error such as a wrong
    ''' password), for each command that it refuses; a refused command is not run.
    ''' </summary>
    Public ReadOnly ResponseCodes As New Dictionary(Of Integer, Byte)

    ''' <summary>
    ''' The field device status that the device sends with every response (e.g. &amp;H40
    ''' configuration changed).
    ''' </summary>
    Public Status As Byte

    ''' <summary>
    ''' Runs a command; returns the response code, aResponse the response data.
    ''' </summary>
    Public Function Transaction(ByVal aCommand As Integer, ByVal aData As Byte(), ByRef aResponse As Byte()) As Byte
        SyncLock Commands
            If ResponseCodes.ContainsKey(aCommand) Then
                aResponse = New Byte() {}
                Return ResponseCodes(aCommand)
            End If
            If aData.Length > 0 Then
                Commands(aCommand) = aData
            ElseIf Not Commands.ContainsKey(aCommand) Then
                aResponse = New Byte() {}
                Return RC_COMMAND_NOT_IMPLEMENTED
            End If
            aResponse = Commands(aCommand)
        End SyncLock
        Return 0
    End Function

    ''' <summary>
    ''' Seeds the store from a text file: one command a line, "number hexdata" (e.g. "140 2042C80000").
    ''' </summary>
    Public Sub Load(ByVal aFileName As String)
        For Each line As String In File.ReadAllLines(aFileName)
            Dim parts As String() = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length = 2 Then Commands(Integer.Parse(parts(0))) = HexToBytes(parts(1))
        Next
    End Sub

    Public Shared Function HexToBytes(ByVal aHex As String) As Byte()
        Dim bytes(aHex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(aHex.Substring(2 * i, 2), 16)
        Next
        Return bytes
    End Function

End Class
