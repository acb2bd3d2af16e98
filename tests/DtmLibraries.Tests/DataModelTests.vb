Imports System.Data
Imports System.Windows.Forms
Imports LANTAVIA.Libraries.ProcessModel
Imports LANTAVIA.Libraries.VirtDatabase
Imports MIDETRA.DTM.Model.DataModel
Imports MIDETRA.DTM.PrivateFunctions
Imports Xunit

' The data-model helpers of PropertyStore.vb and the application environment of a DTM.
Public Class DataModelTests

    ''' <summary>The smallest concrete environment: nothing in the program derives from CAppEnvironment yet.</summary>
    Private Class TestEnvironment
        Inherits CAppEnvironment

        Public Sub New()
        End Sub

        Private Sub New(ByVal aSource As CAppEnvironment, ByVal aComServer As ICommunication, ByVal aDatabaseProvider As IDatabaseProvider)
            MyBase.New(aSource, aComServer, aDatabaseProvider)
        End Sub

        Public Overrides Function Clone(ByVal aComServer As ICommunication, ByVal aDatabaseProvider As IDatabaseProvider) As CAppEnvironment
            Return New TestEnvironment(Me, aComServer, aDatabaseProvider)
        End Function

        Public Overrides Function CreateEventLog() As LANTAVIA.Libraries.EventLog.IEventLog
            Return Nothing
        End Function
        Public Overrides Function GetConfigValue(ByVal aKey As String, ByVal aDefaultValue As Object) As Object
            Return aDefaultValue
        End Function
        Public Overrides Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As MessageBoxButtons, ByVal a_Icon As MessageBoxIcon, ByVal a_defaultButton As MessageBoxDefaultButton) As DialogResult
            Return DialogResult.OK
        End Function
        Public Overrides Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As TSeverity)
        End Sub
        Public Overrides ReadOnly Property MainAssembly() As Reflection.Assembly
            Get
                Return Nothing
            End Get
        End Property
        Public Overrides ReadOnly Property PrivateDialogEnabled() As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property AppropriateGuiLabel() As String
            Get
                Return ""
            End Get
        End Property
        Public Overrides ReadOnly Property AppPath() As String
            Get
                Return ""
            End Get
        End Property
        Public Overrides ReadOnly Property UserDataPath() As String
            Get
                Return ""
            End Get
        End Property
        Public Overrides Function GetPropertyStore(ByVal a_strName As String, ByVal a_bPersistent As Boolean) As IPropertyStore
            Return Nothing
        End Function
    End Class

    Private Class TestDatabase
        Implements IDatabaseProvider

        Public Function GetKeyEntryTable(ByVal aTableName As String) As CKeyEntryTable Implements IDatabaseProvider.GetKeyEntryTable
            Return Nothing
        End Function

        Public Function GetTable(ByVal a_strTableName As String) As CDatabaseTable Implements IDatabaseProvider.GetTable
            If a_strTableName <> "UNITS" Then Return Nothing
            Dim lTable As New DataTable()
            lTable.Columns.Add("Key")
            lTable.Columns.Add("Text")
            lTable.Rows.Add("32", "degC")
            lTable.Rows.Add("33", "degF")
            Return New CDatabaseTable(lTable)
        End Function

        Public Function GetDictionaryText(ByVal a_strKey As String) As String Implements IDatabaseProvider.GetDictionaryText
            Return "text of " & a_strKey
        End Function
    End Class

    Private Class TestParameter
        Inherits CParameter

        Public Sub New(ByVal astrName As String, ByVal astrState As String)
            MyBase.New(astrName)
            State = astrState
        End Sub

        Public Property State() As String
    End Class

    Private Class SemanticDesc
        Implements IParamSemanticDesc

        Public ReadOnly Property Type() As String Implements IParamSemanticDesc.Type
            Get
                Return "enumerator"
            End Get
        End Property
        Public ReadOnly Property Kind() As String Implements IParamSemanticDesc.Kind
            Get
                Return "device"
            End Get
        End Property
        Public ReadOnly Property Domains() As String() Implements IParamSemanticDesc.Domains
            Get
                Return {"low", "mid", "high"}
            End Get
        End Property
        Public ReadOnly Property DomainValues() As String() Implements IParamSemanticDesc.DomainValues
            Get
                Return {"1", "", "3"}
            End Get
        End Property
    End Class

    <Fact>
    Public Sub AppEnvironment_ServesTheTablesAndTextsOfItsDatabase()
        Dim env As New TestEnvironment()
        Dim appEnv As IAppEnvironment = env
        Assert.Null(appEnv.GetRawTable("UNITS"))
        env.SetDatabaseProvider(New TestDatabase())
        env.SetLanguageId("de")

        Dim raw = appEnv.GetRawTable("UNITS")
        Assert.Equal({"Key", "Text", "32", "degC", "33", "degF"}, raw.Cast(Of String)().ToArray())
        Assert.Equal(2, raw.GetUpperBound(0))
        Assert.Equal("text of MSG_1", appEnv.GetDictionaryText("MSG_1"))
        Assert.Equal("de", appEnv.Language)
    End Sub

    <Fact>
    Public Sub AppEnvironment_CloneTakesOnlyTheServicesThatTheSourceHad()
        Dim env As New TestEnvironment()
        env.SetAction(TCurrentAction.TESTONLINE_ENTITIES_INSERT)
        Dim clone As IAppEnvironment = env.Clone(Nothing, New TestDatabase())
        Assert.Null(clone.GetRawTable("UNITS"))
        Assert.Equal(TCurrentAction.TESTONLINE_ENTITIES_INSERT, clone.CurrentAction)
        env.SetDatabaseProvider(New TestDatabase())
        clone = env.Clone(Nothing, New TestDatabase())
        Assert.NotNull(clone.GetRawTable("UNITS"))
    End Sub

    <Fact>
    Public Sub ArgProperties_CarryTheSharedFlagsBetweenFlagSets()
        Dim props As New CArgProperties(TParameterFlags.acVisible Or TParameterFlags.acLocked Or TParameterFlags.acModified)
        Assert.Equal(TDirectoryFlags.dirVisible Or TDirectoryFlags.dirLocked, props.DirectoryFlags)
        Assert.Equal(TTreeItemFlags.tiVisible Or TTreeItemFlags.tiLocked, props.TreeItemFlags)
        props.DirectoryFlags = TDirectoryFlags.dirReadable Or TDirectoryFlags.dirIndividual
        ' Modified has no directory flag and stays set; Individual has no parameter flag.
        Assert.Equal(TParameterFlags.acReadable Or TParameterFlags.acModified, props.ParameterFlags)
        Assert.True(props.Individual)
    End Sub

    <Fact>
    Public Sub ArgProperties_NothingIsVisibleAndInvalidButAnEmptyInstanceIsNot()
        Assert.True(CArgProperties.IsVisible(Nothing))
        Assert.True(CArgProperties.IsInvalid(Nothing))
        Assert.False(CArgProperties.IsLocked(Nothing))
        Assert.False(CArgProperties.IsVisible(New CArgProperties()))
        Assert.True(New CArgProperties().IsNull)
        Assert.False(New CArgProperties(CType(0, TSeparatorFlags)).IsNull)
    End Sub

    <Fact>
    Public Sub ParameterSemantic_KeepsOnlyDomainsThatHaveAValue()
        Dim semantic As New CParameterSemantic()
        Assert.True(semantic.Init(New SemanticDesc()))
        Assert.Equal({"low", "high"}, semantic.Domains)
        Assert.Equal("3", semantic("high"))
        Assert.Equal("", semantic("mid"))
        Assert.False(semantic.Init(Nothing))
    End Sub

    <Fact>
    Public Sub ParameterSelection_ByNameByPropertyAndBySemantic()
        Dim flow As New TestParameter("FlowRate", "M")
        Assert.True(New CParameterSelectCondition("Name", "^Flow").Execute(flow))
        Assert.False(New CParameterSelectCondition("Name", "^Level").Execute(flow))
        Assert.True(New CParameterSelectState("VM").Execute(flow))
        Assert.False(New CParameterSelectState("V").Execute(flow))
        Assert.True(New CParameterSelectCondition("", "^Flow").IsEmpty)
        Dim bySemantic As IProcessObjectSelectCondition = New CParameterSelectSemantic()
        Assert.False(bySemantic.Execute(flow))
        flow.Semantic = New CParameterSemantic()
        Assert.True(bySemantic.Execute(flow))
    End Sub

End Class
