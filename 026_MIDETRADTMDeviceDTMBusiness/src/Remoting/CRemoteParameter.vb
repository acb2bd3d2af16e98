' Wraps GUI parameter and external-control objects in CRemoteStub subclasses. Each class keeps the
' real interface in a field, reports that field as DispatchInterface, and implements the same
' interface by forwarding each member to it. Navigation-node arguments are first passed through
' CRemoteNavigationNode.GetProxyInterface before they reach the wrapped parameter. Each class also
' supplies a creator table pairing an interface type with a method that builds the matching nested
' wrapper. CRemoteParameter builds CRemoteExternalControl, which in turn builds
' CRemoteFunctionDepend.
Option Strict On
Option Explicit On

Imports MIDETRA.DTM.Remoting
Imports MIDETRA.DTM.Model.DataBinding
Imports MIDETRA.DTM.Model.DataBinding.Remoting
Imports MIDETRA.DTM.Model.PrivateFunctions
Imports MIDETRA.DTM.Model.PrivateFunctions.Remoting

Namespace Remoting

  ''' <summary>
  ''' Stub around one IGUIParameter. ComVisible(False) keeps this public type from being exposed to
  ''' COM even if the assembly is marked COM-visible.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(False)> _
  Public Class CRemoteParameter
    Inherits CRemoteStub
    Implements GUI.Interface.Remoting.IGUIParameter

    ''' <summary>
    ''' Factory for isolated creation of remote interfaces.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property CreatorTable() As TItem()
      Get
        Return m_CreatorTable
      End Get
    End Property

    ''' <summary>
    ''' Single entry: IDtmExternalControl is paired with CreateExternalControl. Instance field
    ''' initializers run during construction, so AddressOf binds to this wrapper and therefore to
    ''' its m_Parameter.
    ''' </summary>
    Private m_CreatorTable As TItem() = {New TItem(GetType(IDtmExternalControl), AddressOf CreateExternalControl)}
    ''' <summary>
    ''' The wrapped parameter. It is assigned only in the constructor and is read by every interface
    ''' member below.
    ''' </summary>
    Private m_Parameter As GUI.Interface.Remoting.IGUIParameter = Nothing

    ''' <summary>
    ''' The constructor does not check aParameter. With Nothing, each forwarding member throws a
    ''' NullReferenceException when it is first used.
    ''' </summary>
    Public Sub New(ByVal aParameter As GUI.Interface.Remoting.IGUIParameter)
      Me.m_Parameter = aParameter
    End Sub

    ''' <summary>
    ''' astrArgs is ignored. The control is fetched from m_Parameter anew on each call.
    ''' IGUIParameter.GetExternalControl is typed as IGUIExternalControl, so CType throws
    ''' InvalidCastException if the returned object does not also implement IDtmExternalControl.
    ''' </summary>
    Private Function CreateExternalControl(ByVal astrArgs As String()) As CRemoteStub
      Return New CRemoteExternalControl(CType(Me.m_Parameter.GetExternalControl(), IDtmExternalControl))
    End Function

    ''' <summary>
    ''' Points to the object that handles the wrapped interface
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DispatchInterface() As Object
      Get
        Return Me.m_Parameter
      End Get
    End Property

    ''' <summary>
    ''' Overloads hides only a base member with exactly this signature and leaves other
    ''' GetProxyInterface overloads visible. The object from CRemoteObject.GetSourceInterface is
    ''' cast back to IGUIParameter. A Nothing result stays Nothing, while an object of another type
    ''' makes CType throw InvalidCastException.
    ''' </summary>
    Public Overloads Shared Function GetProxyInterface(ByVal aInterface As GUI.Interface.Remoting.IGUIParameter) As GUI.Interface.Remoting.IGUIParameter
      Return CType(CRemoteObject.GetSourceInterface(aInterface, GetType(GUI.Interface.Remoting.IGUIParameter)), GUI.Interface.Remoting.IGUIParameter)
    End Function

#Region " IGUIParameter Implementation "
    ''' <summary>
    ''' Like most members in this region, DefaultValue forwards straight to m_Parameter with no
    ''' conversion or caching, so each read reaches the wrapped object again. Only UiLabel,
    ''' PersistentValue and ToolTipText alter an argument first.
    ''' </summary>
    Public ReadOnly Property DefaultValue() As String Implements GUI.Interface.Remoting.IGUIParameter.DefaultValue
      Get
        Return m_Parameter.DefaultValue
      End Get
    End Property

    ''' <summary>
    ''' The client string is passed on unchanged. DoPostEdit and DoPreEdit both return the wrapped
    ''' parameter's Boolean result as it comes back.
    ''' </summary>
    Public Function DoPostEdit(ByVal astrClient As String) As Boolean Implements GUI.Interface.Remoting.IGUIParameter.DoPostEdit
      Return Me.m_Parameter.DoPostEdit(astrClient)
    End Function

    Public Function DoPreEdit(ByVal astrClient As String) As Boolean Implements GUI.Interface.Remoting.IGUIParameter.DoPreEdit
      Return Me.m_Parameter.DoPreEdit(astrClient)
    End Function

    ''' <summary>
    ''' Hands back the wrapped parameter's control without wrapping it. A CRemoteExternalControl is
    ''' built only through the creator table entry above.
    ''' </summary>
    Public Function GetExternalControl() As GUI.Interface.Remoting.IGUIExternalControl Implements GUI.Interface.Remoting.IGUIParameter.GetExternalControl
      Return Me.m_Parameter.GetExternalControl()
    End Function

    Public ReadOnly Property Help() As String Implements GUI.Interface.Remoting.IGUIParameter.Help
      Get
        Return m_Parameter.Help
      End Get
    End Property

    Public ReadOnly Property IsAction() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsAction
      Get
        Return m_Parameter.IsAction
      End Get
    End Property

    Public ReadOnly Property IsCommandError() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsCommandError
      Get
        Return m_Parameter.IsCommandError
      End Get
    End Property

    Public ReadOnly Property IsCommunicationError() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsCommunicationError
      Get
        Return m_Parameter.IsCommunicationError
      End Get
    End Property

    Public ReadOnly Property IsDeviceError() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsDeviceError
      Get
        Return m_Parameter.IsDeviceError
      End Get
    End Property

    Public ReadOnly Property IsExecute() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsExecute
      Get
        Return m_Parameter.IsExecute
      End Get
    End Property

    Public ReadOnly Property IsInvalidModified() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsInvalidModified
      Get
        Return m_Parameter.IsInvalidModified
      End Get
    End Property

    Public ReadOnly Property IsNumeric() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsNumeric
      Get
        Return m_Parameter.IsNumeric
      End Get
    End Property

    ''' <summary>
    ''' The two IsOutOfRange overloads implement the two interface overloads separately. The string
    ''' overload passes aValue through untouched and does not parse it.
    ''' </summary>
    Public Function IsOutOfRange() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsOutOfRange
      Return m_Parameter.IsOutOfRange()
    End Function

    Public Function IsOutOfRange(ByVal aValue As String) As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsOutOfRange
      Return m_Parameter.IsOutOfRange(aValue)
    End Function

    Public ReadOnly Property IsReadable() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsReadable
      Get
        Return m_Parameter.IsReadable
      End Get
    End Property

    Public ReadOnly Property IsWriteable() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsWriteable
      Get
        Return m_Parameter.IsWriteable
      End Get
    End Property

    Public ReadOnly Property Label() As String Implements GUI.Interface.Remoting.IGUIParameter.Label
      Get
        Return m_Parameter.Label
      End Get
    End Property

    ''' <summary>
    ''' The node is mapped through CRemoteNavigationNode.GetProxyInterface here, as in
    ''' PersistentValue and ToolTipText.
    ''' </summary>
    Public ReadOnly Property UiLabel(ByVal aNode As GUI.Interface.Remoting.IGUINavigationNode) As String Implements GUI.Interface.Remoting.IGUIParameter.UiLabel
      Get
        Dim lcNode As GUI.Interface.Remoting.IGUINavigationNode = CRemoteNavigationNode.GetProxyInterface(aNode)
        Return m_Parameter.UiLabel(lcNode)
      End Get
    End Property

    Public ReadOnly Property Name() As String Implements GUI.Interface.Remoting.IGUIParameter.Name
      Get
        Return m_Parameter.Name
      End Get
    End Property

    ''' <summary>
    ''' ParameterIconIndex, State, StateErrorText, ToolTipText and ValueIconIndex implement
    ''' IGUIElement members. The class lists only IGUIParameter, so IGUIElement must be an interface
    ''' that IGUIParameter inherits.
    ''' </summary>
    Public ReadOnly Property ParameterIconIndex() As Integer Implements GUI.Interface.Remoting.IGUIElement.ParameterIconIndex
      Get
        Return m_Parameter.ParameterIconIndex
      End Get
    End Property

    Public ReadOnly Property PersistentValue(ByVal aNode As GUI.Interface.Remoting.IGUINavigationNode) As String Implements GUI.Interface.Remoting.IGUIParameter.PersistentValue
      Get
        Dim lcNode As GUI.Interface.Remoting.IGUINavigationNode = CRemoteNavigationNode.GetProxyInterface(aNode)
        Return m_Parameter.PersistentValue(lcNode)
      End Get
    End Property

    Public ReadOnly Property RangeCount() As Integer Implements GUI.Interface.Remoting.IGUIParameter.RangeCount
      Get
        Return m_Parameter.RangeCount
      End Get
    End Property

    ''' <summary>
    ''' The absolute bounds come back as strings. This wrapper does no numeric comparison, leaving
    ''' range checks to IsOutOfRange on the wrapped parameter.
    ''' </summary>
    Public ReadOnly Property RangeMaxValueAbsolute() As String Implements GUI.Interface.Remoting.IGUIParameter.RangeMaxValueAbsolute
      Get
        Return m_Parameter.RangeMaxValueAbsolute
      End Get
    End Property

    ''' <summary>
    ''' RangeMaxValues and RangeMinValues hand out the array reference obtained from m_Parameter,
    ''' and this wrapper makes no copy. RangeCount is forwarded separately, so the wrapper does not
    ''' check it against the array lengths.
    ''' </summary>
    Public ReadOnly Property RangeMaxValues() As String() Implements GUI.Interface.Remoting.IGUIParameter.RangeMaxValues
      Get
        Return m_Parameter.RangeMaxValues
      End Get
    End Property

    Public ReadOnly Property RangeMinValueAbsolute() As String Implements GUI.Interface.Remoting.IGUIParameter.RangeMinValueAbsolute
      Get
        Return m_Parameter.RangeMinValueAbsolute
      End Get
    End Property

    Public ReadOnly Property RangeMinValues() As String() Implements GUI.Interface.Remoting.IGUIParameter.RangeMinValues
      Get
        Return m_Parameter.RangeMinValues
      End Get
    End Property

    Public ReadOnly Property ShortName() As String Implements GUI.Interface.Remoting.IGUIParameter.ShortName
      Get
        Return m_Parameter.ShortName
      End Get
    End Property

    Public ReadOnly Property Source() As ParameterSource Implements GUI.Interface.Remoting.IGUIParameter.Source
      Get
        Return m_Parameter.Source
      End Get
    End Property

    Public ReadOnly Property State() As ParameterState Implements GUI.Interface.Remoting.IGUIElement.State
      Get
        Return m_Parameter.State
      End Get
    End Property

    Public ReadOnly Property StateErrorText() As String Implements GUI.Interface.Remoting.IGUIElement.StateErrorText
      Get
        Return m_Parameter.StateErrorText
      End Get
    End Property

    Public ReadOnly Property Style() As ParameterStyle Implements GUI.Interface.Remoting.IGUIParameter.Style
      Get
        Return m_Parameter.Style
      End Get
    End Property

    Public ReadOnly Property TextLength() As Integer Implements GUI.Interface.Remoting.IGUIParameter.TextLength
      Get
        Return m_Parameter.TextLength
      End Get
    End Property

    Public ReadOnly Property ToolTipText(ByVal aNode As GUI.Interface.Remoting.IGUINavigationNode) As String Implements GUI.Interface.Remoting.IGUIElement.ToolTipText
      Get
        ' Same node mapping as PersistentValue and UiLabel.
        Dim lcNode As GUI.Interface.Remoting.IGUINavigationNode = CRemoteNavigationNode.GetProxyInterface(aNode)
        Return m_Parameter.ToolTipText(lcNode)
      End Get
    End Property

    Public ReadOnly Property Unit() As String Implements GUI.Interface.Remoting.IGUIParameter.Unit
      Get
        Return m_Parameter.Unit
      End Get
    End Property

    ''' <summary>
    ''' The value is returned as the wrapped string with no formatting applied. Its unit comes
    ''' separately through Unit.
    ''' </summary>
    Public ReadOnly Property Value() As String Implements GUI.Interface.Remoting.IGUIParameter.Value
      Get
        Return m_Parameter.Value
      End Get
    End Property

    Public ReadOnly Property TimeStamp() As Date Implements GUI.Interface.Remoting.IGUIParameter.TimeStamp
      Get
        Return m_Parameter.TimeStamp
      End Get
    End Property

    Public ReadOnly Property ValueIconIndex() As Integer Implements GUI.Interface.Remoting.IGUIElement.ValueIconIndex
      Get
        Return m_Parameter.ValueIconIndex
      End Get
    End Property


    ''' <summary>
    ''' ValueList and RawDisplayList, like the range arrays, return whatever array reference
    ''' m_Parameter gives, with no copy made here.
    ''' </summary>
    Public ReadOnly Property ValueList() As String() Implements GUI.Interface.Remoting.IGUIParameter.ValueList
      Get
        Return m_Parameter.ValueList
      End Get
    End Property

    Public ReadOnly Property RawDisplayList() As String() Implements GUI.Interface.Remoting.IGUIParameter.RawDisplayList
      Get
        Return m_Parameter.RawDisplayList
      End Get
    End Property

    Public ReadOnly Property IsUpperCase() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.IsUpperCase
      Get
        Return m_Parameter.IsUpperCase
      End Get
    End Property

    ''' <summary>
    ''' The wrapper keeps no flag of its own. Reads after SetProtectedByEdit reflect whatever
    ''' m_Parameter stores.
    ''' </summary>
    Public ReadOnly Property ProtectedByEdit() As Boolean Implements GUI.Interface.Remoting.IGUIParameter.ProtectedByEdit
      Get
        Return m_Parameter.ProtectedByEdit
      End Get
    End Property

    ''' <summary>
    ''' One of the few members here that change the wrapped object, together with DoPreEdit and
    ''' DoPostEdit. abValue is forwarded unchanged.
    ''' </summary>
    Public Sub SetProtectedByEdit(ByVal abValue As Boolean) Implements GUI.Interface.Remoting.IGUIParameter.SetProtectedByEdit
      m_Parameter.SetProtectedByEdit(abValue)
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Second-level stub around an IDtmExternalControl, built by
  ''' CRemoteParameter.CreateExternalControl. Its own creator table reaches one level further down,
  ''' to IFunctionDepend.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(False)> _
  Public Class CRemoteExternalControl
    Inherits CRemoteStub
    Implements IDtmExternalControl

    ''' <summary>
    ''' IFunctionDepend is paired with CreateFunctionDepend. As in CRemoteParameter, the initializer
    ''' binds AddressOf to this instance.
    ''' </summary>
    Private m_CreatorTable As TItem() = {New TItem(GetType(IFunctionDepend), AddressOf CreateFunctionDepend)}
    Private m_ExternalControl As IDtmExternalControl = Nothing

    ''' <summary>
    ''' A Nothing argument is stored as is, and FunctionDepend and CreateFunctionDepend then throw
    ''' NullReferenceException when called.
    ''' </summary>
    Public Sub New(ByVal aExternalControl As IDtmExternalControl)
      Me.m_ExternalControl = aExternalControl
    End Sub

    ''' <summary>
    ''' astrArgs is ignored. FunctionDepend is read from the wrapped control on each call and placed
    ''' in a new CRemoteFunctionDepend.
    ''' </summary>
    Private Function CreateFunctionDepend(ByVal astrArgs As String()) As CRemoteStub
      ' Global. makes the name resolve from the root namespace rather than relative to the
      ' enclosing MIDETRA.DTM.DeviceDTM namespace.
      Return New Global.MIDETRA.DTM.Model.PrivateFunctions.Remoting.Business.CRemoteFunctionDepend(Me.m_ExternalControl.FunctionDepend)
    End Function

    ''' <summary>
    ''' Factory for isolated creation of remote interfaces.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property CreatorTable() As TItem()
      Get
        Return m_CreatorTable
      End Get
    End Property

    ''' <summary>
    ''' Points to the object that handles the wrapped interface
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DispatchInterface() As Object
      Get
        Return Me.m_ExternalControl
      End Get
    End Property

    '-------------------------------------------------------------------------------------------------------
    ' Public Properties 
    '-------------------------------------------------------------------------------------------------------

#Region " IExternalControl Implementation "
    ''' <summary>
    ''' Returns the unwrapped IFunctionDepend. The CRemoteFunctionDepend wrapper is built only
    ''' through the creator table.
    ''' </summary>
    Public ReadOnly Property FunctionDepend() As IFunctionDepend Implements IDtmExternalControl.FunctionDepend
      Get
        Return m_ExternalControl.FunctionDepend
      End Get
    End Property
#End Region

  End Class
End Namespace
