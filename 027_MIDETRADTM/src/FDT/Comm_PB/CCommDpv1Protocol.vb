Option Strict On
Option Explicit On

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm

Namespace FDT.Comm_PB

    ''' <summary>
    ''' The Profibus DPV1 protocol of the frame's communication.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CCommDpv1Protocol
        Inherits CRTCommProtocol

        ''' <summary>
        ''' The protocol is identified by the GUID that the register services keep for the Profibus
        ''' id, not by a constant of its own.
        ''' </summary>
        Public Overrides ReadOnly Property ProtocolId() As String
            Get
                Return CRTRegisterServices.GetProtocolGuid(CRTRegisterServices.RTCommProtocolId.Profibus)
            End Get
        End Property

        ''' <summary>
        ''' Each call returns a new DPV1 packet typed as the base packet, so callers working through
        ''' CRTCommProtocol get it without naming its class.
        ''' </summary>
        Public Overrides Function CreatePacket() As CRTCommPacket
            Return New CCommDpv1Packet()
        End Function

    End Class

End Namespace
