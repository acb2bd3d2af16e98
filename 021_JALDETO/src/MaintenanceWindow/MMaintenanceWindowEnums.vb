' Tags each message shown in the maintenance window with the communication event or outgoing
' request it came from.
Namespace MaintenanceWindow
    Public Module MMaintenanceWindowEnums
        Public Enum MaintenanceMsgSender
            mmsOnConnectResponse = 1
            mmsOnDisconnectResponse = 2
            mmsOnTransactionResponse = 3
            mmsOnAbort = 4
            mmsTransactionRequest = 5
        End Enum
    End Module

End Namespace
