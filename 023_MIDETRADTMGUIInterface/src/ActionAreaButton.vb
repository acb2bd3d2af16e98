Option Strict On
Option Explicit On 

''' <summary>
''' Values follow member order with None as 0, so inserting a member renumbers the ones after it.
''' </summary>
Public Enum ActionAreaButton
    None

    ' Used in Windows only 
    Cancel
    ' Used via LCI 
    Close
    ' Used in Windows only 
    Apply
    ' Used in Windows only 
    Ok
End Enum
