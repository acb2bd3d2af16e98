''' <summary>
''' A parameter of the data model. Selections find it by its name or by the text of any of its
''' properties.
''' </summary>
Public Class CParameter
  Implements LANTAVIA.Libraries.ProcessModel.IProcessObject

  Private m_strName As String = String.Empty
  Private m_Semantic As CParameterSemantic = Nothing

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
