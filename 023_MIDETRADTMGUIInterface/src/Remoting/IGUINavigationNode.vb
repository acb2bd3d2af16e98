Option Strict On
Option Explicit On
Imports System.Collections
Imports MIDETRA.DTM.Model.DataBinding

Namespace Remoting

''' <summary>
''' Beschreibung der NodeInfo-Schnittstelle,
''' d.h. aller Knoten im Baum der Geräteparameter
''' </summary>
Public Interface IGUINavigationNode

    ''' <summary>
    ''' This is a Default property, so node(i) returns a child. Keep the index within
    ''' ChildNodeCount.
    ''' </summary>
    Default ReadOnly Property ChildNode(ByVal aChildNodeIndex As Integer) As IGUINavigationNode

    #Region "Child-Nodes (Groups)"
    ReadOnly Property ChildNodeCount() As Integer
    #End Region

    #Region "UI Property"
    ReadOnly Property Text() As String
    ReadOnly Property UiLabel() As String
    ReadOnly Property Key() As String
    #End Region

    #Region "Read/Write-Properties depending on UserLevel"
    ''' <summary>
    ''' NodeChildOption chooses whether the check covers this node, only its children, or both.
    ''' </summary>
    ReadOnly Property IsReadable(ByVal aUserLevel As Integer, ByVal aNodeChildOption As NodeChildOption) As Boolean
    ReadOnly Property IsWriteable(ByVal aUserLevel As Integer, ByVal aNodeChildOption As NodeChildOption) As Boolean
    ReadOnly Property IsLocked(ByVal aUserLevel As Integer) As Boolean
    ReadOnly Property HasEditableParameters(ByVal aUserLevel As Integer, ByVal aNodeChildOption As NodeChildOption) As Boolean
    Function IsVisible(ByVal aUserLevel As Integer) As Boolean
    #End Region

    #Region "GroupItems"
    ReadOnly Property NodeItemsCount() As Integer
    ''' <summary>
    ''' The ArrayList is untyped, so each entry needs a cast before use.
    ''' </summary>
    Function GetNodeItems() As ArrayList
    ''' <summary>
    ''' Setzt den Wert eines Parameters auf Sender-Ebene
    ''' </summary>
    ''' <param name="aParameterName">Name des Parameters</param>
    ''' <param name="aUserLevel">UserLevel, für den der Wert gelten soll</param>
    ''' <param name="aValue">Wert</param>
    Sub SetParameter(ByVal aParameterName As String, ByVal aUserLevel As Integer, ByVal aValue As String)
    ''' <summary>
    ''' Returns actual Value of Parameter on Sender.
    ''' </summary>
    Function GetParameterPersistentValue(ByVal aParameterName As String) As String

    #End Region

    #Region "Observer"
    ReadOnly Property State() As ParameterState
    #End Region

    #Region "ToolTipText from Help Attribute"
    ''' <summary>
    ''' With a name, returns the tooltip of that parameter. Without one, returns the tooltip of the
    ''' node itself.
    ''' </summary>
    ReadOnly Property ToolTipText(ByVal aParameterName As String) As String
    ReadOnly Property ToolTipText() As String
    #End Region

    ReadOnly Property SeparatorToolTipText(ByVal aSeparatorName As String) As String

    ''' <summary>
    ''' Gibt an, ob ein ActiveX anstatt des Property Browsers oder eines Dialogs geöffnet wird.
    ''' </summary>
    ''' <param name="aName">Immer "View"</param>
    ''' <remarks>
    ''' In der View Area angezeigt. Baum-Gruppe verweist auf ein ActiveX.
    ''' </remarks>
    ReadOnly Property IsControl(Optional ByVal aName As String = "View") As Boolean


    ''' <summary>
    ''' Gibt an, wie das ActiveX geöffnet werden soll, ob modal oder non modal. 
    ''' Nur wenn ein ActiveX geöffnet werden soll.
    ''' </summary>
    ''' <param name="aName">Immer "ViewOption"</param>
    ReadOnly Property ControlViewOption(Optional ByVal aName As String = "ViewOption") As String
    ReadOnly Property IsDirectMode() As Boolean
    #Region "Management"
    ''' <summary>
    ''' These are the same pre-edit and post-edit pair as on IGUIParameter, keyed by the client
    ''' string.
    ''' </summary>
    Function DoPreEdit(ByVal astrClient As String) As Boolean
    Function DoPostEdit(ByVal astrClient As String) As Boolean
    ReadOnly Property Environment() As IGUIAppEnvironment
    #End Region

    #Region "ActionAreaButtons"
    ''' <summary>
    ''' The default "View" equals ViewColumns.VIEW, as in IsControl. The default "ViewOption" of
    ''' ControlViewOption equals ViewColumns.VIEW_OPTION.
    ''' </summary>
    Function GetExternalControl(Optional ByVal aName As String = "View") As IGUIExternalControl
    #End Region

    #Region "Diverse Bedingungen"
    ''' <summary>
    ''' The user level values here follow the UserRoleStates numbering.
    ''' </summary>
    Function IsExpanded(ByVal aUserLevel As Integer) As Boolean
    Function IsInvalidModified(ByVal aCheckChilds As Boolean, ByVal aUserLevel As Integer) As Boolean
    Function IsValidModified(ByVal aCheckChilds As Boolean, ByVal aUserLevel As Integer) As Boolean
    ''' <summary>
    ''' NodeChildOption works here as it does in IsReadable and IsWriteable.
    ''' </summary>
    ReadOnly Property IsPrintable(ByVal aUserLevel As Integer, ByVal aNodeChildOption As NodeChildOption) As Boolean
    #End Region
End Interface
End Namespace
