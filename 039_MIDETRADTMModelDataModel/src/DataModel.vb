''' <summary>
''' A parameter of the data model. Selections find it by its name or by the text of any of its
''' properties.
''' </summary>
Public Class CParameter
  Implements LANTAVIA.Libraries.ProcessModel.IProcessObject

  ''' <summary>
  ''' Called after the value of a parameter with a dynamic dependency has changed.
  ''' </summary>
  Public Delegate Sub ResolveDependHandler(ByVal aParameter As CParameter)

  Private m_strName As String = String.Empty
  Private m_Semantic As CParameterSemantic = Nothing
  Private m_Value As Object = ""
  Private m_bModified As Boolean = False
  Private m_OnResolveDepend As ResolveDependHandler = Nothing

  Public Sub New(ByVal astrName As String)
    m_strName = astrName
  End Sub

  Public ReadOnly Property Name() As String Implements LANTAVIA.Libraries.ProcessModel.IProcessObject.Name
    Get
      Return m_strName
    End Get
  End Property

  ''' <summary>
  ''' Nothing while the parameter has no semantic description.
  ''' </summary>
  Public Property Semantic() As CParameterSemantic
    Get
      Return m_Semantic
    End Get
    Set(ByVal Value As CParameterSemantic)
      m_Semantic = Value
    End Set
  End Property

  ''' <summary>
  ''' The address of the parameter in its data server: its name.
  ''' </summary>
  Public ReadOnly Property Address() As String
    Get
      Return m_strName
    End Get
  End Property

  ''' <summary>
  ''' Setting a different value marks the parameter modified and resolves its dependency.
  ''' </summary>
  Public Overridable Property Value() As Object
    Get
      Return m_Value
    End Get
    Set(ByVal Value As Object)
      If Object.Equals(m_Value, Value) Then Return
      m_Value = Value
      m_bModified = True
      If m_OnResolveDepend IsNot Nothing Then m_OnResolveDepend(Me)
    End Set
  End Property

  ''' <summary>
  ''' True once the value has changed since the last ResetModified.
  ''' </summary>
  Public ReadOnly Property IsModified() As Boolean
    Get
      Return m_bModified
    End Get
  End Property

  Public Sub ResetModified()
    m_bModified = False
  End Sub

  Public Property OnResolveDepend() As ResolveDependHandler
    Get
      Return m_OnResolveDepend
    End Get
    Set(ByVal Value As ResolveDependHandler)
      m_OnResolveDepend = Value
    End Set
  End Property

  ''' <summary>
  ''' The named property of this parameter (or of a derived class) as text; Nothing gives "".
  ''' </summary>
  Public Function GetPropertyString(ByVal astrProperty As String) As String
    Return CStr(CallByName(Me, astrProperty, CallType.Get))
  End Function

End Class

''' <summary>
''' The semantic description of a parameter as the database holds it. Domains(i) pairs with
''' DomainValues(i).
''' </summary>
Public Interface IParamSemanticDesc
  ReadOnly Property Type() As String
  ReadOnly Property Kind() As String
  ReadOnly Property Domains() As String()
  ReadOnly Property DomainValues() As String()
End Interface

''' <summary>
''' Gives the application environment access to the tables and the dictionary of the DTM database.
''' </summary>
Public Interface IDatabaseProvider
  Function GetKeyEntryTable(ByVal aTableName As String) As CKeyEntryTable
  Function GetTable(ByVal a_strTableName As String) As LANTAVIA.Libraries.VirtDatabase.CDatabaseTable
  Function GetDictionaryText(ByVal a_strKey As String) As String
End Interface
