Imports System.Windows.Forms

Public Class CParameterSelectCondition
  Inherits LANTAVIA.Libraries.ProcessModel.CProcessSelectRegEx

  Private m_strProperty As String = String.Empty

  Protected Sub New(ByVal astrProperty As String, ByVal aPattern As LANTAVIA.Libraries.ProcessModel.CRegExPattern)

    MyBase.New(aPattern)
    m_strProperty = astrProperty

  End Sub

  Public Sub New(ByVal astrProperty As String, ByVal astrPattern As String)

    MyBase.New(astrPattern)
    m_strProperty = astrProperty

  End Sub

  Public Overrides ReadOnly Property IsEmpty() As Boolean
    Get
      ' A condition without a property name counts as empty whatever its pattern is.
      Return m_strProperty = "" OrElse MyBase.IsEmpty
    End Get
  End Property

  Public Overrides Function Execute(ByVal aObject As LANTAVIA.Libraries.ProcessModel.IProcessObject) As Boolean

    ' "Name" is handled by the base regex selection. Every other property is read as a string
    ' from the object, which is cast to CParameter, so other object types raise
    ' InvalidCastException.
    If m_strProperty = "Name" Then
      Return MyBase.Execute(aObject)
    Else
      Dim lstrProperty As String = CType(aObject, CParameter).GetPropertyString(m_strProperty)
      Return IsMatch(lstrProperty)
    End If

  End Function

End Class

Public Class CParameterSelectState
  Inherits CParameterSelectCondition

  ''' <summary>
  ''' A shared instance that matches every state.
  ''' </summary>
  Public Shared ReadOnly All As CParameterSelectState = New CParameterSelectState(LANTAVIA.Libraries.ProcessModel.CRegExPattern.All)

  Protected Sub New(ByVal aPattern As LANTAVIA.Libraries.ProcessModel.CRegExPattern)
    MyBase.New("State", aPattern)
  End Sub

  Public Sub New(ByVal astrStates As String)
    ' The states string is turned into a character-class pattern through FormatClass and tested
    ' against the "State" property.
    MyBase.New("State", LANTAVIA.Libraries.ProcessModel.CRegExPattern.FormatClass(astrStates))
  End Sub

End Class

''' <summary>
''' Selects parameters that have a semantic attached. It is never empty, so it always takes part
''' in a selection.
''' </summary>
Public Class CParameterSelectSemantic
  Implements LANTAVIA.Libraries.ProcessModel.IProcessObjectSelectCondition

  Private ReadOnly Property IsEmpty() As Boolean Implements LANTAVIA.Libraries.ProcessModel.IProcessObjectSelectCondition.IsEmpty
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Casts to CParameter, so only parameter objects may be passed.
  ''' </summary>
  Private Function Execute(ByVal aObject As LANTAVIA.Libraries.ProcessModel.IProcessObject) As Boolean Implements LANTAVIA.Libraries.ProcessModel.IProcessObjectSelectCondition.Execute
    Return CType(aObject, CParameter).Semantic IsNot Nothing
  End Function

End Class

Public Class CParameterSemantic

  Public Enum SemanticType
    [byte]
    [float]
    [double]
    [int]
    unsigned
    enumerator
    bitEnumerator
    index
    ascii
    packedAscii
    password
    bitString
    hexString
    [date]
    time
    dateAndTime
    duration
    binary
    structured
    dtmSpecific
  End Enum

  Public Enum SemanticKind
    alarm
    analogInput
    analogOutput
    computation
    contained
    correction
    device
    diagnostic
    digitalInput
    digitalOutput
    discrete
    discreteInput
    discreteOutput
    [dynamic]
    frequency
    frequencyInput
    frequencyOutput
    hart
    input
    local
    localDisplay
    operate
    output
    sensorCorrection
    service
    tune
    others
  End Enum

  ''' <summary>
  ''' Maps a semantic type to the TypeCode used to hold its value. Several semantic types share
  ''' one code: duration maps to DateTime, and bitEnumerator maps to UInt64 so it can hold a wide
  ''' bit set. Values outside the enum give TypeCode.Empty.
  ''' </summary>
  Public Shared Function SemanticTypeToTypeCode(ByVal aSemType As SemanticType) As TypeCode
    Select Case aSemType
      Case SemanticType.byte
        Return TypeCode.Byte
      Case SemanticType.float
        Return TypeCode.Single
      Case SemanticType.double
        Return TypeCode.Double
      Case SemanticType.int
        Return TypeCode.Int32
      Case SemanticType.unsigned
        Return TypeCode.UInt32
      Case SemanticType.enumerator
        Return TypeCode.Int32
      Case SemanticType.bitEnumerator
        Return TypeCode.UInt64
      Case SemanticType.index
        Return TypeCode.Int32
      Case SemanticType.ascii, SemanticType.packedAscii, SemanticType.password
        Return TypeCode.String
      Case SemanticType.bitString
        Return TypeCode.String
      Case SemanticType.hexString
        Return TypeCode.String
      Case SemanticType.date, SemanticType.time, SemanticType.dateAndTime
        Return TypeCode.DateTime
      Case SemanticType.duration
        Return TypeCode.DateTime
      Case SemanticType.binary
        Return TypeCode.Object
      Case SemanticType.structured
        Return TypeCode.Object
      Case SemanticType.dtmSpecific
        Return TypeCode.Object
      Case Else
        Return TypeCode.Empty
    End Select
  End Function

  Private m_strType As String = String.Empty
  Private m_strKind As String = String.Empty
  Private m_strDomains() As String = Nothing
  Private m_strDomainValues() As String = Nothing

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Copies type and kind, then keeps only the domain entries whose value is non-empty, pairing
  ''' Domains(i) with DomainValues(i) by index. Example: values {"1", "", "3"} leave two entries,
  ''' the first and the third. Returns False only when the descriptor is Nothing.
  ''' </summary>
  Public Function Init(ByVal aParamSemanticDesc As IParamSemanticDesc) As Boolean

    If aParamSemanticDesc Is Nothing Then
      Return False
    End If

    m_strType = aParamSemanticDesc.Type
    m_strKind = aParamSemanticDesc.Kind

    Dim lDomains() As String = aParamSemanticDesc.Domains
    Dim lDomainValues() As String = aParamSemanticDesc.DomainValues

    Dim lnDomainCount As Integer = 0
    For i As Integer = 0 To lDomainValues.Length - 1
      If lDomainValues(i).Length > 0 Then lnDomainCount += 1
    Next

    ' When no value is empty, the descriptor's arrays are stored as they are rather than copied,
    ' so later changes to them show through here.
    If lnDomainCount = lDomainValues.Length Then
      m_strDomains = lDomains
      m_strDomainValues = lDomainValues
      Return True
    End If

    ' If every value is empty this becomes ReDim (-1), which gives zero-length arrays, not
    ' Nothing.
    ReDim m_strDomains(lnDomainCount - 1)
    ReDim m_strDomainValues(lnDomainCount - 1)
    lnDomainCount = 0
    For i As Integer = 0 To lDomainValues.Length - 1
      If lDomainValues(i).Length > 0 Then
        m_strDomains(lnDomainCount) = lDomains(i)
        m_strDomainValues(lnDomainCount) = lDomainValues(i)
        lnDomainCount += 1
        ' Stops once the filtered arrays are full, so trailing empty values are not scanned.
        If lnDomainCount = m_strDomains.Length Then
          Exit For
        End If
      End If
    Next

    Return True

  End Function

  Public ReadOnly Property Type() As String
    Get
      Return m_strType
    End Get
  End Property

  Public ReadOnly Property Kind() As String
    Get
      Return m_strKind
    End Get
  End Property

  Public ReadOnly Property Domains() As String()
    Get
      ' Before Init, callers get an empty array instead of Nothing. After Init this is the
      ' stored array itself, so changing it changes the lookups done by DomainValue.
      If m_strDomains Is Nothing Then
        Return New String() {}
      Else
        Return m_strDomains
      End If
    End Get
  End Property

  Default Public ReadOnly Property DomainValue(ByVal astrDomain As String) As String
    Get
      If m_strDomains Is Nothing Then Return String.Empty
      ' Exact match through Array.IndexOf, so the first duplicate domain wins and an unknown
      ' domain yields an empty string rather than an exception.
      Dim lnIndex As Integer = Array.IndexOf(m_strDomains, astrDomain)
      If lnIndex = -1 Then Return String.Empty
      Return m_strDomainValues(lnIndex)
    End Get
  End Property

End Class

''' <summary>
''' Provides an abstract base class for all applications.
''' </summary>
Public MustInherit Class CAppEnvironment
  Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment, IDisposable

#Region "Definitions"

#End Region

#Region "Declarations"

  Private m_strLanguage As String = ""
  Private m_nUserLevel As Integer = 0
  Private m_strSystemTag As String = ""
  Private m_strVersionInformation As String = ""

  Private m_ComServer As MIDETRA.DTM.PrivateFunctions.ICommunication = Nothing
  Private m_DatabaseProvider As IDatabaseProvider = Nothing
  ''' <summary>
  ''' The TCurrentAction member with value 0 is used until SetAction is called.
  ''' </summary>
  Private m_CurrentAction As MIDETRA.DTM.PrivateFunctions.TCurrentAction = CType(0, MIDETRA.DTM.PrivateFunctions.TCurrentAction)
  Private m_EventLog As LANTAVIA.Libraries.EventLog.IEventLog = Nothing

#End Region

#Region "Construction"

  Protected Sub New()
  End Sub

  ''' <summary>
  ''' Copies the scalar state and shares the source's event log. The communication and database
  ''' objects come from the arguments, but only when the source had one; a source without them
  ''' yields Nothing even if arguments are passed.
  ''' </summary>
  Protected Sub New(ByVal aEnvironment As CAppEnvironment, ByVal aComServer As MIDETRA.DTM.PrivateFunctions.ICommunication, ByVal aDatabaseProvider As IDatabaseProvider)
    Me.New()
    m_strLanguage = aEnvironment.m_strLanguage
    m_nUserLevel = aEnvironment.m_nUserLevel
    m_strSystemTag = aEnvironment.m_strSystemTag
    m_strVersionInformation = aEnvironment.m_strVersionInformation
    m_CurrentAction = aEnvironment.m_CurrentAction
    m_EventLog = aEnvironment.m_EventLog
    If aEnvironment.m_ComServer IsNot Nothing Then
      m_ComServer = aComServer
    End If
    If aEnvironment.m_DatabaseProvider IsNot Nothing Then
      m_DatabaseProvider = aDatabaseProvider
    End If
  End Sub

  Public Sub SetAction(ByVal aAction As MIDETRA.DTM.PrivateFunctions.TCurrentAction)
    m_CurrentAction = aAction
  End Sub

  Public Sub SetUserLevel(ByVal anUserLevel As Integer)
    m_nUserLevel = anUserLevel
  End Sub

  Public Sub SetLanguageId(ByVal astrLanguageId As String)
    m_strLanguage = astrLanguageId
  End Sub

  Public Sub SetCommunication(ByVal aCommunication As MIDETRA.DTM.PrivateFunctions.ICommunication)
    m_ComServer = aCommunication
  End Sub

  Public Sub SetDatabaseProvider(ByVal aDatabaseProvider As IDatabaseProvider)
    m_DatabaseProvider = aDatabaseProvider
  End Sub

  Public Sub SetInstanceInfo(ByVal astrSystemTag As String, ByVal astrVersionInformation As String)
    m_strSystemTag = astrSystemTag
    m_strVersionInformation = astrVersionInformation
  End Sub

  Public MustOverride Function CreateEventLog() As LANTAVIA.Libraries.EventLog.IEventLog
  Public MustOverride Function Clone(ByVal aComServer As MIDETRA.DTM.PrivateFunctions.ICommunication, ByVal aDatabaseProvider As IDatabaseProvider) As CAppEnvironment

#End Region

#Region "Implementation Interface IAppEnvironment"

  Public ReadOnly Property EventLog() As LANTAVIA.Libraries.EventLog.IEventLog Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.EventLog
    Get
      ' Created on first read and cached. If CreateEventLog returns Nothing, it is called again
      ' on the next read.
      If m_EventLog Is Nothing Then
        m_EventLog = CreateEventLog()
      End If
      Return m_EventLog
    End Get
  End Property

  Public Overloads Function GetKeyEntryTable(ByVal aTableName As String) As CKeyEntryTable Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetKeyEntryTable
    ' Without a database provider this returns Nothing, not an empty table.
    If m_DatabaseProvider Is Nothing Then Return Nothing
    Return m_DatabaseProvider.GetKeyEntryTable(aTableName)
  End Function

  Public ReadOnly Property Communication() As MIDETRA.DTM.PrivateFunctions.ICommunication Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.Communication
    Get
      Return m_ComServer
    End Get
  End Property

  Public ReadOnly Property ApplicationRemoteControl() As MIDETRA.DTM.PrivateFunctions.IApplicationRemoteControl Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.ApplicationRemoteControl
    Get
      ' Always Nothing in this base class.
      Return Nothing
    End Get
  End Property

  Public ReadOnly Property CurrentAction() As MIDETRA.DTM.PrivateFunctions.TCurrentAction Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.CurrentAction
    Get
      Return m_CurrentAction
    End Get
  End Property

  Public ReadOnly Property Language() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.Language
    Get
      Return m_strLanguage
    End Get
  End Property

  Public ReadOnly Property OperationPhase() As MIDETRA.DTM.PrivateFunctions.TOperationPhase Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.OperationPhase
    Get
      ' Always the TOperationPhase member with value 0. This value is not stored anywhere.
      Return CType(0, MIDETRA.DTM.PrivateFunctions.TOperationPhase)
    End Get
  End Property

  Public ReadOnly Property UserLevel() As Integer Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.UserLevel
    Get
      Return m_nUserLevel
    End Get
  End Property

  Public ReadOnly Property SystemTag() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.SystemTag
    Get
      Return m_strSystemTag
    End Get
  End Property

  Public ReadOnly Property VersionInformationName() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.VersionInformationName
    Get
      Return m_strVersionInformation
    End Get
  End Property

  Public MustOverride Function GetConfigValue(ByVal aKey As String, ByVal aDefaultValue As Object) As Object Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetConfigValue
  Public MustOverride Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As MessageBoxButtons, ByVal a_Icon As MessageBoxIcon, ByVal a_defaultButton As MessageBoxDefaultButton) As DialogResult Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.ShowMessage
  Public MustOverride Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As MIDETRA.DTM.PrivateFunctions.TSeverity) Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.TraceMessage
  Public MustOverride ReadOnly Property MainAssembly() As Reflection.Assembly Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.MainAssembly
  Public MustOverride ReadOnly Property PrivateDialogEnabled() As Boolean Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.PrivateDialogEnabled
  Public MustOverride ReadOnly Property AppropriateGuiLabel() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.AppropriateGuiLabel
  Public MustOverride ReadOnly Property AppPath() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.AppPath
  Public MustOverride ReadOnly Property UserDataPath() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.UserDataPath
  Public MustOverride Function GetPropertyStore(ByVal a_strName As String, ByVal a_bPersistent As Boolean) As MIDETRA.DTM.PrivateFunctions.IPropertyStore Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetPropertyStore

#End Region

#Region "Methods"

  Public Overridable Function GetRawTable(ByVal a_strTableName As String) As String(,) Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetRawTable
    If m_DatabaseProvider Is Nothing Then Return Nothing
    Dim lTable As LANTAVIA.Libraries.VirtDatabase.CDatabaseTable
    lTable = m_DatabaseProvider.GetTable(a_strTableName)
    If lTable Is Nothing Then Return Nothing
    ' The result has one extra row: row 0 holds the column names and data row n sits at index n
    ' + 1. Example: 3 rows by 2 columns gives an array indexed (0..3, 0..1).
    Dim lstrResult(lTable.RowCount, lTable.ColCount - 1) As String
    For nCol As Integer = 0 To lTable.ColCount - 1
      lstrResult(0, nCol) = lTable.GetColName(nCol)
    Next
    For nRow As Integer = 0 To lTable.RowCount - 1
      For nCol As Integer = 0 To lTable.ColCount - 1
        lstrResult(nRow + 1, nCol) = lTable.GetItemString(nRow, nCol)
      Next
    Next
    Return lstrResult
  End Function

  Public Overridable Function GetDictionaryText(ByVal a_strKey As String) As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetDictionaryText
    ' Returns Nothing, not an empty string, when no database provider is set.
    If m_DatabaseProvider Is Nothing Then Return Nothing
    Return m_DatabaseProvider.GetDictionaryText(a_strKey)
  End Function

  ''' <summary>
  ''' Base implementation that resolves no token. Derived classes may override it.
  ''' </summary>
  Public Overridable Function GetObjectFromToken(a_strToken As String) As Object Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetObjectFromToken
    Return Nothing
  End Function

#End Region

#Region "IDisposable Support"
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' References are only dropped, not disposed, so their lifetime stays with whoever created
    ' them. A second call does nothing.
    If Not Me.disposedValue Then
      If disposing Then
        Me.m_ComServer = Nothing
        Me.m_DatabaseProvider = Nothing
        Me.m_EventLog = Nothing
      End If
    End If
    Me.disposedValue = True
  End Sub
#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(disposing As Boolean).
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region
#End Region

End Class

Public Class CArgProperties
  Implements LANTAVIA.Libraries.Core.INullableType

  ''' <summary>
  ''' The ordinal of each member is used as the bit position in m_Properties, from 0 to 7.
  ''' </summary>
  Private Enum eProperty
    apVisible
    apLocked
    apWriteable
    apReadable
    apIndividual
    apInvalid
    apModified
    apNonPersistent
  End Enum

  ''' <summary>
  ''' Stays Nothing until a setter runs. While it is Nothing, every flag reads as False.
  ''' </summary>
  Private m_Properties As LANTAVIA.Libraries.Core.CBitmask = Nothing

  Public Sub New()
  End Sub

  Public Sub New(ByVal aParameterFlags As MIDETRA.DTM.PrivateFunctions.TParameterFlags)
    ParameterFlags = aParameterFlags
  End Sub

  Public Sub New(ByVal aDirectoryFlags As MIDETRA.DTM.PrivateFunctions.TDirectoryFlags)
    DirectoryFlags = aDirectoryFlags
  End Sub

  Public Sub New(ByVal aTreeItemFlags As MIDETRA.DTM.PrivateFunctions.TTreeItemFlags)
    TreeItemFlags = aTreeItemFlags
  End Sub

  Public Sub New(ByVal aSeparatorFlags As MIDETRA.DTM.PrivateFunctions.TSeparatorFlags)
    SeparatorFlags = aSeparatorFlags
  End Sub

  ''' <summary>
  ''' Returns False instead of reading the bitmask when it was never constructed.
  ''' </summary>
  Private Function GetProperty(ByVal aBit As Integer) As Boolean
    If IsNull Then Return False
    Return m_Properties.IsSet(aBit)
  End Function

  ''' <summary>
  ''' Creates the bitmask on the first write, even when the value written is False.
  ''' </summary>
  Private Sub SetProperty(ByVal aBit As Integer, ByVal abValue As Boolean)
    Construct()
    m_Properties.Set(aBit, abValue)
  End Sub

  ''' <summary>
  ''' A missing properties object counts as visible, writeable, readable and invalid, but not as
  ''' locked, modified or non-persistent. An existing object whose bitmask was never set reports
  ''' False for every flag, so Nothing and an empty instance answer differently here.
  ''' </summary>
  Public Shared Function IsVisible(ByVal aProperties As CArgProperties) As Boolean
    Return aProperties Is Nothing OrElse aProperties.Visible
  End Function

  Public Shared Function IsLocked(ByVal aProperties As CArgProperties) As Boolean
    Return aProperties IsNot Nothing AndAlso aProperties.Locked
  End Function

  Public Shared Function IsWriteable(ByVal aProperties As CArgProperties) As Boolean
    Return aProperties Is Nothing OrElse aProperties.Writeable
  End Function

  Public Shared Function IsReadable(ByVal aProperties As CArgProperties) As Boolean
    Return aProperties Is Nothing OrElse aProperties.Readable
  End Function

  ''' <summary>
  ''' Nothing counts as invalid, unlike the other flags in the Nothing-means-False group.
  ''' </summary>
  Public Shared Function IsInvalid(ByVal aProperties As CArgProperties) As Boolean
    Return aProperties Is Nothing OrElse aProperties.Invalid
  End Function

  Public Shared Function IsModified(ByVal aProperties As CArgProperties) As Boolean
    Return aProperties IsNot Nothing AndAlso aProperties.Modified
  End Function

  Public Shared Function IsNonPersistent(ByVal aProperties As CArgProperties) As Boolean
    Return aProperties IsNot Nothing AndAlso aProperties.NonPersistent
  End Function

  Public Property Visible() As Boolean
    Get
      Return GetProperty(eProperty.apVisible)
    End Get
    Set(ByVal Value As Boolean)
      SetProperty(eProperty.apVisible, Value)
    End Set
  End Property

  Public Property Locked() As Boolean
    Get
      Return GetProperty(eProperty.apLocked)
    End Get
    Set(ByVal Value As Boolean)
      SetProperty(eProperty.apLocked, Value)
    End Set
  End Property

  Public Property Writeable() As Boolean
    Get
      Return GetProperty(eProperty.apWriteable)
    End Get
    Set(ByVal Value As Boolean)
      SetProperty(eProperty.apWriteable, Value)
    End Set
  End Property

  Public Property Readable() As Boolean
    Get
      Return GetProperty(eProperty.apReadable)
    End Get
    Set(ByVal Value As Boolean)
      SetProperty(eProperty.apReadable, Value)
    End Set
  End Property

  Public Property Individual() As Boolean
    Get
      Return GetProperty(eProperty.apIndividual)
    End Get
    Set(ByVal Value As Boolean)
      SetProperty(eProperty.apIndividual, Value)
    End Set
  End Property

  Public Property Invalid() As Boolean
    Get
      Return GetProperty(eProperty.apInvalid)
    End Get
    Set(ByVal Value As Boolean)
      SetProperty(eProperty.apInvalid, Value)
    End Set
  End Property

  Public Property Modified() As Boolean
    Get
      Return GetProperty(eProperty.apModified)
    End Get
    Set(ByVal Value As Boolean)
      SetProperty(eProperty.apModified, Value)
    End Set
  End Property

  Public Property NonPersistent() As Boolean
    Get
      Return GetProperty(eProperty.apNonPersistent)
    End Get
    Set(ByVal Value As Boolean)
      SetProperty(eProperty.apNonPersistent, Value)
    End Set
  End Property

  Public Property ParameterFlags() As MIDETRA.DTM.PrivateFunctions.TParameterFlags
    Get
      Dim lResult As MIDETRA.DTM.PrivateFunctions.TParameterFlags = CType(0, MIDETRA.DTM.PrivateFunctions.TParameterFlags)

      If Visible Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TParameterFlags.acVisible
      If Locked Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TParameterFlags.acLocked
      If Readable Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TParameterFlags.acReadable
      If Writeable Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TParameterFlags.acWriteable
      If Invalid Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TParameterFlags.acInvalid
      If Modified Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TParameterFlags.acModified
      If NonPersistent Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TParameterFlags.acNonPersistent

      Return lResult
    End Get
    Set(ByVal Value As MIDETRA.DTM.PrivateFunctions.TParameterFlags)
      ' Every bit is written, even for a zero value, so after this the bitmask exists and IsNull
      ' is False. Individual is left unchanged because this flag set has no bit for it.
      Visible = (Value And MIDETRA.DTM.PrivateFunctions.TParameterFlags.acVisible) = MIDETRA.DTM.PrivateFunctions.TParameterFlags.acVisible
      Locked = (Value And MIDETRA.DTM.PrivateFunctions.TParameterFlags.acLocked) = MIDETRA.DTM.PrivateFunctions.TParameterFlags.acLocked
      Readable = (Value And MIDETRA.DTM.PrivateFunctions.TParameterFlags.acReadable) = MIDETRA.DTM.PrivateFunctions.TParameterFlags.acReadable
      Writeable = (Value And MIDETRA.DTM.PrivateFunctions.TParameterFlags.acWriteable) = MIDETRA.DTM.PrivateFunctions.TParameterFlags.acWriteable
      Invalid = (Value And MIDETRA.DTM.PrivateFunctions.TParameterFlags.acInvalid) = MIDETRA.DTM.PrivateFunctions.TParameterFlags.acInvalid
      Modified = (Value And MIDETRA.DTM.PrivateFunctions.TParameterFlags.acModified) = MIDETRA.DTM.PrivateFunctions.TParameterFlags.acModified
      NonPersistent = (Value And MIDETRA.DTM.PrivateFunctions.TParameterFlags.acNonPersistent) = MIDETRA.DTM.PrivateFunctions.TParameterFlags.acNonPersistent
    End Set
  End Property

  Public Property DirectoryFlags() As MIDETRA.DTM.PrivateFunctions.TDirectoryFlags
    Get
      Dim lResult As MIDETRA.DTM.PrivateFunctions.TDirectoryFlags = CType(0, MIDETRA.DTM.PrivateFunctions.TDirectoryFlags)

      If Visible Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirVisible
      If Locked Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirLocked
      If Readable Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirReadable
      If Writeable Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirWriteable
      If Individual Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirIndividual

      Return lResult
    End Get
    Set(ByVal Value As MIDETRA.DTM.PrivateFunctions.TDirectoryFlags)
      ' Invalid, Modified and NonPersistent are left unchanged, so converting through directory
      ' flags keeps them internally while dropping them from the result.
      Visible = (Value And MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirVisible) = MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirVisible
      Locked = (Value And MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirLocked) = MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirLocked
      Readable = (Value And MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirReadable) = MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirReadable
      Writeable = (Value And MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirWriteable) = MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirWriteable
      Individual = (Value And MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirIndividual) = MIDETRA.DTM.PrivateFunctions.TDirectoryFlags.dirIndividual
    End Set
  End Property

  Public Property TreeItemFlags() As MIDETRA.DTM.PrivateFunctions.TTreeItemFlags
    Get
      Dim lResult As MIDETRA.DTM.PrivateFunctions.TTreeItemFlags = CType(0, MIDETRA.DTM.PrivateFunctions.TTreeItemFlags)

      If Visible Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiVisible
      If Locked Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiLocked
      If Readable Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiReadable
      If Writeable Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiWriteable

      Return lResult
    End Get
    Set(ByVal Value As MIDETRA.DTM.PrivateFunctions.TTreeItemFlags)
      ' Only four bits are carried here. Individual, Invalid, Modified and NonPersistent keep
      ' their previous values.
      Visible = (Value And MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiVisible) = MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiVisible
      Locked = (Value And MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiLocked) = MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiLocked
      Readable = (Value And MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiReadable) = MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiReadable
      Writeable = (Value And MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiWriteable) = MIDETRA.DTM.PrivateFunctions.TTreeItemFlags.tiWriteable
    End Set
  End Property

  Public Property SeparatorFlags() As MIDETRA.DTM.PrivateFunctions.TSeparatorFlags
    Get
      Dim lResult As MIDETRA.DTM.PrivateFunctions.TSeparatorFlags = CType(0, MIDETRA.DTM.PrivateFunctions.TSeparatorFlags)

      If Visible Then lResult = lResult Or MIDETRA.DTM.PrivateFunctions.TSeparatorFlags.seVisible

      Return lResult
    End Get
    Set(ByVal Value As MIDETRA.DTM.PrivateFunctions.TSeparatorFlags)
      ' Only Visible is carried here. Every other bit keeps its previous value.
      Visible = (Value And MIDETRA.DTM.PrivateFunctions.TSeparatorFlags.seVisible) = MIDETRA.DTM.PrivateFunctions.TSeparatorFlags.seVisible
    End Set
  End Property

#Region "Implementation INullableType"

  Public ReadOnly Property IsNull() As Boolean Implements LANTAVIA.Libraries.Core.INullableType.IsNull
    Get
      Return m_Properties Is Nothing
    End Get
  End Property

  ''' <summary>
  ''' Keeps any existing bitmask, so calling it repeatedly does not reset flags.
  ''' </summary>
  Private Function Construct() As Boolean Implements LANTAVIA.Libraries.Core.INullableType.Construct
    If m_Properties Is Nothing Then
      m_Properties = New LANTAVIA.Libraries.Core.CBitmask
    End If
  End Function

  ''' <summary>
  ''' Drops all flags at once. Afterwards IsNull is True and every getter reads False.
  ''' </summary>
  Private Sub Destruct() Implements LANTAVIA.Libraries.Core.INullableType.Destruct
    m_Properties = Nothing
  End Sub

#End Region

End Class
