Option Strict On
Option Explicit On

Imports System.Globalization
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.Model.DataModel
Imports MIDETRA.DTM.PrivateFunctions

Namespace DeviceDTM.Business

    ''' <summary>
    ''' A parameter of the DTM, from a row of the _PARAM table: ID, Label, Type (int, float,
    ''' string or enum), Unit, Default, for enum the Values "value=text;value=text", and Edit.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CDtmParameter
        Inherits CParameter
        Implements IRTParameter

        Private m_DataModel As CDtmDataModel
        Private m_strLabel As String
        Private m_strType As String
        Private m_strUnit As String
        Private m_strDefault As String
        Private m_Values As New List(Of KeyValuePair(Of String, String))
        Private m_bLocked As Boolean = False

        Public Sub New(ByVal aDataModel As CDtmDataModel, ByVal aName As String, ByVal aLabel As String, ByVal aType As String, _
                       ByVal aUnit As String, ByVal aDefault As String, ByVal aValues As String)
            MyBase.New(aName)
            m_DataModel = aDataModel
            m_strLabel = aLabel
            m_strType = aType
            m_strUnit = aUnit
            m_strDefault = aDefault
            For Each entry As String In aValues.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim separator As Integer = entry.IndexOf("="c)
                m_Values.Add(New KeyValuePair(Of String, String)(entry.Substring(0, separator), entry.Substring(separator + 1)))
            Next
        End Sub

        Public ReadOnly Property Label() As String Implements IRTParameter.Label
            Get
                Return m_strLabel
            End Get
        End Property

        Public ReadOnly Property Unit() As String Implements IRTParameter.Unit
            Get
                Return m_strUnit
            End Get
        End Property

        Public ReadOnly Property DataType() As String Implements IRTParameter.DataType
            Get
                Return m_strType
            End Get
        End Property

        Public ReadOnly Property DefaultValue() As String
            Get
                Return m_strDefault
            End Get
        End Property

        ''' <summary>
        ''' The entries "value=text" of an enum: value and text each.
        ''' </summary>
        Public ReadOnly Property Values() As IList(Of KeyValuePair(Of String, String))
            Get
                Return m_Values
            End Get
        End Property

        ''' <summary>
        ''' How the value is shown: a C format such as "%.2f" (the _PARAM column Edit).
        ''' </summary>
        Public Property Edit() As String = ""

        ''' <summary>
        ''' The flags that the private functions give the parameter (e.g. the visibility that a
        ''' validation computes), kept for the next function and the DTM.
        ''' </summary>
        Public Property ParameterFlags() As TParameterFlags = TParameterFlags.acVisible Or TParameterFlags.acReadable Or TParameterFlags.acWriteable
        Public Property TreeItemFlags() As TTreeItemFlags = TTreeItemFlags.tiVisible Or TTreeItemFlags.tiReadable Or TTreeItemFlags.tiWriteable

        Public ReadOnly Property IsLocked() As Boolean
            Get
                Return m_bLocked
            End Get
        End Property

        Public Overloads ReadOnly Property Name() As String Implements IRTParameter.Name
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' A change of the value is reported to the data model.
        ''' </summary>
        Public Overrides Property Value() As Object Implements IRTParameter.Value
            Get
                Return MyBase.Value
            End Get
            Set(ByVal Value As Object)
                Dim oldValue As Object = MyBase.Value
                MyBase.Value = Value
                If Not Object.Equals(oldValue, MyBase.Value) Then m_DataModel.OnParameterValueChanged(Me)
            End Set
        End Property

        Public ReadOnly Property ValueText() As String Implements IRTParameter.ValueText
            Get
                Return Convert.ToString(MyBase.Value, CultureInfo.InvariantCulture)
            End Get
        End Property

        Public Sub SetLocked(ByVal abLocked As Boolean)
            m_bLocked = abLocked
        End Sub

        ''' <summary>
        ''' The display text of an enum value; the value text for other types.
        ''' </summary>
        Public Function GetClassDisplayValue() As String
            For Each entry As KeyValuePair(Of String, String) In m_Values
                If entry.Key = ValueText Then Return entry.Value
            Next
            Return ValueText
        End Function

        ''' <summary>
        ''' Sets the value from text: for an enum its display text or value, else the invariant
        ''' text of the type. False for a locked parameter or a text that does not fit the type.
        ''' </summary>
        Public Function ValueFromString(ByVal aText As String) As Boolean
            If m_bLocked Then Return False
            Dim newValue As Object = ParseValue(aText)
            If newValue Is Nothing Then Return False
            Value = newValue
            Return True
        End Function

        ''' <summary>
        ''' The value of a text in the parameter's type, or Nothing when it does not fit.
        ''' </summary>
        Friend Function ParseValue(ByVal aText As String) As Object
            Select Case m_strType
                Case "enum"
                    For Each entry As KeyValuePair(Of String, String) In m_Values
                        If entry.Value = aText OrElse entry.Key = aText Then Return Integer.Parse(entry.Key, CultureInfo.InvariantCulture)
                    Next
                    Return Nothing
                Case "int"
                    Dim intValue As Integer
                    If Not Integer.TryParse(aText, NumberStyles.Integer, CultureInfo.InvariantCulture, intValue) Then Return Nothing
                    Return intValue
                Case "float"
                    Dim floatValue As Double
                    If Not Double.TryParse(aText, NumberStyles.Float, CultureInfo.InvariantCulture, floatValue) Then Return Nothing
                    Return floatValue
                Case Else
                    Return aText
            End Select
        End Function

    End Class

    ''' <summary>
    ''' The parameters of a process channel: its FDT channel element.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CDtmChannelParameter

        Private m_DataModel As CDtmDataModel
        Private m_FDTChannelElement As New CRTChannelElement()

        Public Sub New(ByVal aDataModel As CDtmDataModel, ByVal aName As String, ByVal abProtected As Boolean, ByVal aIndex As Integer, _
                       ByVal aDataType As CRTChannelElement.eDataType, ByVal aSignalType As CRTChannelElement.eSignalType)
            m_DataModel = aDataModel
            With m_FDTChannelElement
                .Name = aName
                .ProtectedByChannelAssignment = abProtected
                .Index = aIndex
                .DataType = aDataType
                .SignalType = aSignalType
            End With
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return m_FDTChannelElement.Name
            End Get
        End Property

        Public ReadOnly Property FDTChannelElement() As CRTChannelElement
            Get
                Return m_FDTChannelElement
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A Profibus process channel: its place in the process image.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusChannelParameter
        Inherits CDtmChannelParameter

        Public Sub New(ByVal aDataModel As CDtmDataModel, ByVal aName As String, ByVal abProtected As Boolean, ByVal aIndex As Integer, _
                       ByVal aDataType As CRTChannelElement.eDataType, ByVal aSignalType As CRTChannelElement.eSignalType, _
                       ByVal aBitPosition As Integer, ByVal aBitLength As Integer, ByVal aApi As Integer, ByVal aSlot As Integer, ByVal aSlotIndex As Integer)
            MyBase.New(aDataModel, aName, abProtected, aIndex, aDataType, aSignalType)
            With FDTChannelElement.DpAddress
                .BitPosition = aBitPosition
                .BitLength = aBitLength
                .Api = aApi
                .Slot = aSlot
                .Index = aSlotIndex
            End With
        End Sub

    End Class

    ''' <summary>
    ''' A process channel of the data model.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CDtmChannel
        Implements IRTChannel

        Private m_RTContext As CRTContext
        Private m_ChannelParameter As CDtmChannelParameter
        Private m_bActive As Boolean = True

        Public Sub New(ByVal aRTContext As CRTContext, ByVal aChannelParameter As CDtmChannelParameter)
            m_RTContext = aRTContext
            m_ChannelParameter = aChannelParameter
        End Sub

        Public ReadOnly Property ChannelParameter() As CDtmChannelParameter
            Get
                Return m_ChannelParameter
            End Get
        End Property

        Public Property Active() As Boolean Implements IRTChannel.Active
            Get
                Return m_bActive
            End Get
            Set(ByVal value As Boolean)
                m_bActive = value
            End Set
        End Property

        Public ReadOnly Property ChannelId() As String Implements IRTChannel.ChannelId
            Get
                Return m_ChannelParameter.Name
            End Get
        End Property

        Public ReadOnly Property ChannelElement() As CRTChannelElement Implements IRTChannel.ChannelElement
            Get
                Return m_ChannelParameter.FDTChannelElement
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The channels of a data model by name, in the order they were added. A name without a
    ''' channel gives Nothing.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CDtmChannels
        Inherits Dictionary(Of String, CDtmChannel)
        Implements IRTChannelList

        Default Public Shadows ReadOnly Property Item(ByVal aName As String) As CDtmChannel
            Get
                Dim channel As CDtmChannel = Nothing
                TryGetValue(aName, channel)
                Return channel
            End Get
        End Property

        Public Function First() As IRTChannel Implements IRTChannelList.First
            For Each channel As CDtmChannel In Values
                Return channel
            Next
            Return Nothing
        End Function

        Public Function NextOf(ByVal aChannel As IRTChannel) As IRTChannel Implements IRTChannelList.NextOf
            Dim found As Boolean = False
            For Each channel As CDtmChannel In Values
                If found Then Return channel
                found = channel Is aChannel
            Next
            Return Nothing
        End Function

    End Class

End Namespace
