Imports LANTAVIA.Libraries.ProcessModel
Imports MIDETRA.DTM.Model.DataModel
Imports MIDETRA.DTM.PrivateFunctions
Imports Xunit

' The data-model helpers of PropertyStore.vb.
Public Class DataModelTests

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
    Public Sub ArgProperties_CarryTheSharedFlagsBetweenFlagSets()
        ' Parameter flags Visible, Locked and Modified map to directory and tree-item flags.
        ' Modified has no counterpart in either set, so both derived sets hold only Visible and
        ' Locked.
        Dim props As New CArgProperties(TParameterFlags.acVisible Or TParameterFlags.acLocked Or TParameterFlags.acModified)
        Assert.Equal(TDirectoryFlags.dirVisible Or TDirectoryFlags.dirLocked, props.DirectoryFlags)
        Assert.Equal(TTreeItemFlags.tiVisible Or TTreeItemFlags.tiLocked, props.TreeItemFlags)
        ' Assigning directory flags replaces the flags the sets share, so Visible and Locked are
        ' cleared and Readable is set. Individual is kept only through the Individual property.
        props.DirectoryFlags = TDirectoryFlags.dirReadable Or TDirectoryFlags.dirIndividual
        ' Modified has no directory flag and stays set; Individual has no parameter flag.
        Assert.Equal(TParameterFlags.acReadable Or TParameterFlags.acModified, props.ParameterFlags)
        Assert.True(props.Individual)
    End Sub

    <Fact>
    Public Sub ParameterSemantic_KeepsOnlyDomainsThatHaveAValue()
        Dim semantic As New CParameterSemantic()
        Assert.True(semantic.Init(New SemanticDesc()))
        ' The values {"1", "", "3"} pair with the domains by position, so "mid" gets the empty
        ' value and is dropped, which leaves low and high.
        Assert.Equal({"low", "high"}, semantic.Domains)
        Assert.Equal("3", semantic("high"))
        ' Looking up a dropped domain gives an empty string instead of failing.
        Assert.Equal("", semantic("mid"))
        ' Init with Nothing reports False instead of throwing.
        Assert.False(semantic.Init(Nothing))
    End Sub

    <Fact>
    Public Sub ParameterSelection_ByNameByPropertyAndBySemantic()
        Dim flow As New TestParameter("FlowRate", "M")
        ' The Name condition takes a regular expression, so "^Flow" matches "FlowRate" and
        ' "^Level" does not.
        Assert.True(New CParameterSelectCondition("Name", "^Flow").Execute(flow))
        Assert.False(New CParameterSelectCondition("Name", "^Level").Execute(flow))
        ' With state "M", the selection passes for "VM", which contains the letter, and fails for
        ' "V", which does not.
        Assert.True(New CParameterSelectState("VM").Execute(flow))
        Assert.False(New CParameterSelectState("V").Execute(flow))
        ' A condition with no property name counts as empty, even when it carries a pattern.
        Assert.True(New CParameterSelectCondition("", "^Flow").IsEmpty)
        Dim bySemantic As IProcessObjectSelectCondition = New CParameterSelectSemantic()
        ' The semantic selection fails while the parameter has no semantic. It passes once any
        ' semantic object is attached, even one that Init was never called on.
        Assert.False(bySemantic.Execute(flow))
        flow.Semantic = New CParameterSemantic()
        Assert.True(bySemantic.Execute(flow))
    End Sub

End Class
