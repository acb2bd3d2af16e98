Option Strict On
Option Explicit On 

''' <summary>
''' Values are explicit, so a member added later leaves these numbers unchanged.
''' </summary>
Public Enum DeviceDiagnosisStates
    None = 0
    Failure = 1
    FuncCheck = 2
    OffSpec = 3
    Maintenance = 4
    Valid = 5
	Inactive = 6
End Enum
