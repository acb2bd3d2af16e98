Option Strict On
Option Explicit On

Namespace Remoting
''' <summary>
''' Zustandsanzeige für das Datenmodell
''' </summary>
Public Enum InstanceDataSetStates
    ''' <summary>
    ''' None is 0, so an unset field of this type reads as None.
    ''' </summary>
    None
    Initial
    AllDataLoaded
    ValidModified
    InvalidModified
End Enum
End Namespace

''' <summary>
''' User Rollen
''' </summary>
Public Enum UserRoleStates
    ''' <summary>
    ''' Values follow position, from 0 to 5, and match the UserLevel integers noted beside each
    ''' role. Inserting a role would shift every higher level.
    ''' </summary>
    Observer = 0    'UserLevel = 0
    [Operator]      'UserLevel = 1
    Maintenance     'UserLevel = 2
    PlanningEngineer    'UserLevel = 3
    Administrator       'UserLevel = 4
    OEM                 'UserLevel = 5
End Enum

Namespace Remoting
''' <summary>
''' Offline States
''' </summary>
Public Enum OfflineDataStates
    ''' <summary>
    ''' Idle is 0, so a field that has not been set reads as Idle.
    ''' </summary>
    Idle = 0
    StartRead
    EndRead_Success
    EndRead_Failed
End Enum
End Namespace
