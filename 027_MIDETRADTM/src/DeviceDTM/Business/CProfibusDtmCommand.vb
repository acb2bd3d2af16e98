Option Strict On
Option Explicit On

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.FDT.Comm_PB
Imports MIDETRA.DTM.Model.CommunicationModel

Namespace DeviceDTM.Business

    ''' <summary>
    ''' A Profibus DPV1 command: a read or write of the slot and index in its address
    ''' ("slot,index").
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusDtmCommand
        Inherits CDtmCommand

        Public Sub New(ByVal aCommand As CCommand, ByVal bDownload As Boolean, ByVal aRTContext As CRTContext, ByVal aSuspendedCommandList As CCommandList)
            MyBase.New(aCommand, bDownload, aRTContext, aSuspendedCommandList)
        End Sub

        ''' <summary>
        ''' Splits the address "slot,index" at the comma, so "3,17" gives slot 3 and index 17.
        ''' Byte.Parse throws on a part outside 0 to 255 or not numeric, and an address without a
        ''' comma makes address(1) throw.
        ''' </summary>
        Public Overrides Function CreateRequest(ByVal aProtocol As CRTCommProtocol) As CRTCommPacket
            Dim packet As CCommDpv1Packet = CType(aProtocol.CreatePacket(), CCommDpv1Packet)
            Dim address As String() = Command.Address.Split(","c)
            packet.Slot = Byte.Parse(address(0))
            packet.Index = Byte.Parse(address(1))
            ' A download writes the bytes from BuildData to the slot and index. An upload sends a
            ' read with no data.
            If IsDownload Then
                packet.SchemaCommType = RTCommSchemaType.RTComm_Write
                packet.CommData = New CRTByteStream With {.Bytes = BuildData()}
            Else
                packet.SchemaCommType = RTCommSchemaType.RTComm_Read
            End If
            Return packet
        End Function

    End Class

End Namespace
