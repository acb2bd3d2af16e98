' Enumerates connection, data source and communication-in-progress states.
Option Strict On
Option Explicit On

Namespace Remoting
Public Enum ConnectionStates
    None
    Connecting
    Validating
    ValidConnected
    InvalidConnected
    Disconnecting
    Disconnected
    Disturbed
    CommunicationSet
End Enum
''' <summary>
''' Initial, Dataset and Device each have a Locked variant, and the four Dataset-Device states cover
''' every combination of either side being locked.
''' </summary>
Public Enum DataSourceStates
    None
    Initial
    InitialLocked
    Dataset
    DatasetLocked
    Device
    DeviceLocked
    DatasetDevice
    DatasetLockedDevice
    DatasetDeviceLocked
    DatasetLockedDeviceLocked
End Enum
Public Enum CommunicationInProgressStates
    None
    CommunicationInProgress
End Enum
End Namespace
