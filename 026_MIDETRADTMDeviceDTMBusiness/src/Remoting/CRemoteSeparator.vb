' Wraps an IGUISeparator in a CRemoteStub subclass that forwards each property to the wrapped
' separator. Navigation-node arguments are first mapped through
' CRemoteNavigationNode.GetProxyInterface.
Option Strict On
Option Explicit On

Imports MIDETRA.DTM.Remoting


Namespace Remoting

  ''' <summary>
  ''' Unlike CRemoteParameter, this class does not override CreatorTable, so it adds no creator
  ''' entries of its own.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(False)> _
  Public Class CRemoteSeparator
    Inherits CRemoteStub
    Implements GUI.Interface.Remoting.IGUISeparator

    ''' <summary>
    ''' Assigned only in the constructor. A Nothing separator makes each property throw
    ''' NullReferenceException on first use.
    ''' </summary>
    Private m_Separator As GUI.Interface.Remoting.IGUISeparator = Nothing

    Public Sub New(ByVal aSeparator As GUI.Interface.Remoting.IGUISeparator)
      Me.m_Separator = aSeparator
    End Sub

    ''' <summary>
    ''' Points to the object that handles the wrapped interface
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DispatchInterface() As Object
      Get
        Return Me.m_Separator
      End Get
    End Property

#Region " IGUISeparator Implementation "
    ''' <summary>
    ''' Help, Label and Name forward unchanged.
    ''' </summary>
    Public ReadOnly Property Help() As String Implements GUI.Interface.Remoting.IGUISeparator.Help
      Get
        Return m_Separator.Help
      End Get
    End Property

    Public ReadOnly Property Label() As String Implements GUI.Interface.Remoting.IGUISeparator.Label
      Get
        Return m_Separator.Label
      End Get
    End Property

    ''' <summary>
    ''' The node is mapped through CRemoteNavigationNode.GetProxyInterface, as in CRemoteParameter.
    ''' </summary>
    Public ReadOnly Property UiLabel(ByVal aNode As GUI.Interface.Remoting.IGUINavigationNode) As String Implements GUI.Interface.Remoting.IGUISeparator.UiLabel
      Get
        Return m_Separator.UiLabel(CRemoteNavigationNode.GetProxyInterface(aNode))
      End Get
    End Property

    Public ReadOnly Property Name() As String Implements GUI.Interface.Remoting.IGUISeparator.Name
      Get
        Return m_Separator.Name
      End Get
    End Property

    ''' <summary>
    ''' Same node mapping as UiLabel.
    ''' </summary>
    Public ReadOnly Property ToolTipText(ByVal aNode As GUI.Interface.Remoting.IGUINavigationNode) As String Implements GUI.Interface.Remoting.IGUISeparator.ToolTipText
      Get
        Return m_Separator.ToolTipText(CRemoteNavigationNode.GetProxyInterface(aNode))
      End Get
    End Property
#End Region

  End Class
End Namespace
