' Declares what the GUI reads for items of the parameter tree. IGUIElement carries state, tooltip
' and icon indices; IGUIParameter adds value, ranges, labels, access flags and edit hooks;
' IGUINodeItem presents an item as either a parameter or a separator. Labels, tooltips and
' persistent values take an IGUINavigationNode, so one item can answer differently under different
' nodes. Access checks on IGUINodeItem take the user level as an argument.
Option Strict On
Option Explicit On 

Imports MIDETRA.DTM.Model.DataBinding

''' <summary>
''' Sets the scope of IGUINavigationNode checks such as IsReadable, IsWriteable and IsPrintable: the
''' node itself, only its children, or both.
''' </summary>
Public Enum NodeChildOption
    nodeOnly
    childsOnly
    nodeAndChilds
End Enum

Namespace Remoting
''' <summary>
''' The members that the GUI shows for every element of the parameter tree.
''' </summary>
Public Interface IGUIElement
    ReadOnly Property ToolTipText(ByVal aNode As IGUINavigationNode) As String
    ReadOnly Property State() As ParameterState
    ReadOnly Property StateErrorText() As String
    ReadOnly Property ValueIconIndex() As Integer
    ReadOnly Property ParameterIconIndex() As Integer
End Interface

''' <summary>
''' Beschreibung der NodeItem-Schnittstelle,
''' d.h. aller Parameter und Separatoren im Baum der IODD-Geräteparameter
''' </summary>
Public Interface IGUIParameter
    Inherits IGUIElement
    ReadOnly Property Name() As String
    ReadOnly Property Value() As String
    ReadOnly Property TimeStamp() As Date
    ReadOnly Property DefaultValue() As String
    ''' <summary>
    ''' Because this is the default property, parameter(node) reads the persistent value as seen
    ''' from that node.
    ''' </summary>
    Default ReadOnly Property PersistentValue(ByVal aNode As IGUINavigationNode) As String
    ReadOnly Property RangeMinValueAbsolute() As String
    ReadOnly Property RangeMaxValueAbsolute() As String

    ''' <summary>
    ''' RangeCount sits beside the RangeMinValues and RangeMaxValues arrays, so a parameter can
    ''' declare several ranges besides its absolute minimum and maximum.
    ''' </summary>
    ReadOnly Property RangeCount() As Integer
    ReadOnly Property RangeMaxValues() As String()
    ReadOnly Property RangeMinValues() As String()
    ''' <summary>
    ''' There are two overloads: one tests a supplied candidate string, and the other takes no
    ''' argument.
    ''' </summary>
    Function IsOutOfRange(ByVal aValue As String) As Boolean
    Function IsOutOfRange() As Boolean

    ReadOnly Property Label() As String
    ReadOnly Property UiLabel(ByVal aNode As IGUINavigationNode) As String
    ReadOnly Property ShortName() As String
    ReadOnly Property Help() As String

    ReadOnly Property Unit() As String
    ReadOnly Property Style() As ParameterStyle

    ReadOnly Property IsNumeric() As Boolean
    ReadOnly Property TextLength() As Integer

    ReadOnly Property IsReadable() As Boolean
    ReadOnly Property IsWriteable() As Boolean
    ReadOnly Property IsExecute() As Boolean
    ReadOnly Property IsAction() As Boolean

    ReadOnly Property ValueList() As String()

    ReadOnly Property RawDisplayList() As String()

    #Region "Error States"
    ReadOnly Property IsCommunicationError() As Boolean
    ReadOnly Property IsDeviceError() As Boolean
    ReadOnly Property IsCommandError() As Boolean
    #End Region

    #Region "Parameter States"
    ReadOnly Property Source() As ParameterSource
    Function DoPreEdit(ByVal astrClient As String) As Boolean
    Function DoPostEdit(ByVal astrClient As String) As Boolean
    #End Region


    #Region "Control Related"
    Function GetExternalControl() As IGUIExternalControl
    ReadOnly Property IsInvalidModified() As Boolean
    ReadOnly Property IsUpperCase() As Boolean

    ReadOnly Property ProtectedByEdit() As Boolean
    Sub SetProtectedByEdit(ByVal abValue As Boolean)
    #End Region

End Interface

''' <summary>
''' IsParameter and IsSeparator flags sit beside the GetParameter and GetSeparator accessors for the
''' two kinds of tree item.
''' </summary>
Public Interface IGUINodeItem
    ReadOnly Property Name() As String
    ReadOnly Property IsParameter() As Boolean
    ReadOnly Property IsSeparator() As Boolean
    ReadOnly Property GetParameter() As IGUIParameter
    ReadOnly Property GetSeparator() As IGUISeparator


    Function IsVisible(ByVal anUserLevel As Integer) As Boolean
    Function IsLocked(ByVal anUserLevel As Integer) As Boolean
    Function IsExecutable(ByVal anUserLevel As Integer) As Boolean
    Function IsEditable(ByVal anUserLevel As Integer) As Boolean
    Function IsReadable(ByVal anUserLevel As Integer) As Boolean
End Interface
End Namespace
