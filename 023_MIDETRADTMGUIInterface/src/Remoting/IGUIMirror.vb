Option Strict On
Option Explicit On

Namespace Remoting
''' <summary>
''' Kopie der Datenstruktur des Device/Datasets
''' </summary>
''' <remarks>
''' - Observer werden im Mirror registriert(Group). Typ aus NodeInfo abfragbar
''' - NodeInfo zur Beschreibung der Navigationsstruktur
''' </remarks>
Public Interface IGUIMirror
    ''' <summary>
    ''' Stop and restore are both keyed by the invoke id of the calling control.
    ''' </summary>
    Sub StopRecording(ByVal astrInvokeId As String)
    Sub RestoreRecorded(ByVal astrInvokeId As String)

    Function GetGroup(ByVal astrGroupId As String) As IGUINavigationNode
    Function GetRootGroupOfFunction(ByVal astrFuncId As String) As IGUINavigationNode

    ''' <summary>
    ''' UserLevel is the Integer passed to the visibility and access checks. UserRoleStates maps
    ''' roles to levels 0 to 5.
    ''' </summary>
    ReadOnly Property UserLevel() As Integer
    ReadOnly Property UserRole() As UserRoleStates

    #Region "GroupParameter und IsDatasetModified"
    ''' <summary>
    ''' Registration is made per group and aspect. Deregister with the same group, aspect and
    ''' observer.
    ''' </summary>
    Shadows Function RegisterGroup(ByVal astrGroupId As String, ByVal astrAspect As String, ByVal aTrigger As IGUIObserver, ByVal abNotify As Boolean) As Boolean
    Shadows Function DeregisterGroup(ByVal astrGroupId As String, ByVal astrAspect As String, ByVal aTrigger As IGUIObserver, ByVal abNotify As Boolean) As Boolean
    Shadows Function ReadGroupParameter(ByVal astrGuiId As String, ByVal astrGroupId As String, ByVal astrAspect As String, ByVal aReadChilds As Boolean) As Boolean
    Shadows Function WriteGroupParameter(ByVal astrGuiId As String, ByVal astrGroupId As String, ByVal astrAspect As String, ByVal aWriteChilds As Boolean) As Boolean
    ''' <summary>
    ''' The period is in milliseconds, and the other arguments are those of ReadGroupParameter.
    ''' </summary>
    Shadows Function CyclicRefreshGroupParameter(ByVal anMilliseconds As Integer, ByVal astrGuiId As String, ByVal astrGroupId As String, ByVal astrAspect As String, ByVal aReadChilds As Boolean) As Boolean
    Shadows Function DoParameterAction(ByVal astrGuiId As String, ByVal aParameter As IGUIParameter) As Boolean
    Shadows Function CancelReadWriteParameter(ByVal astrGuiId As String) As Boolean
    Shadows Function PrintGroupParameter(ByVal astrFunctionCall As String, ByVal astrNodeKey As String, ByVal aPrintChilds As Boolean) As Boolean
    Function IsDatasetModifiedByGui(ByVal astrGuiId As String, ByVal astrFuncId As String) As Boolean
    Sub UpdateDataSetModified(ByVal astrFuncId As String)
    #End Region

    ''' <summary>
    ''' Language ids are Integers here, while IGUIDataControl.SetLanguage takes a string.
    ''' </summary>
    ReadOnly Property LanguageIds() As Integer()
    ReadOnly Property CurrentLanguageId() As Integer
    Sub SetCurrentLanguageId(ByVal anId As Integer)

    ''' <summary>
    ''' The new value is passed as a string, the same form as IGUIParameter.Value.
    ''' </summary>
    Function EditParameter(ByVal astrInvokeId As String, ByVal aParameter As IGUIParameter, ByVal aValue As String) As Boolean

    'Fdt ActiveX's auf Max. 1 pro Funktionsaufruf beschränken siehe FDT-GUI Specs:
    ' 2.4.2 Stops:
    ' Call of an Active X without Action Area.
    ' o "Single start-up Function Restriction"; Multiple start of same Function Call is inhibited by the FDTDTM, otherwise risk of data inconsistency 

    Function IsValidActiveXFunctionCall(ByVal aFunctionCall As String) As Boolean

    '      ####################   DataModel Access   ####################
    ReadOnly Property Environment() As IGUIAppEnvironment
    Function GetParameter(ByVal astrName As String) As IGUIParameter
    Function IsFunctionPrintable(ByVal aFunctionCall As String) As Boolean

End Interface
End Namespace
