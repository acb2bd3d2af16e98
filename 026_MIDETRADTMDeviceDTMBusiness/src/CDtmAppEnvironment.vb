Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.DataModel
Imports MIDETRA.DTM.PrivateFunctions

''' <summary>
''' The application environment that a private function of the DTM gets.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmAppEnvironment
    Inherits CAppEnvironment

    ''' <summary>
    ''' Source of every value below; a clone shares the same context.
    ''' </summary>
    Private m_Context As CDtmContext

    Public Sub New(ByVal aContext As CDtmContext)
        m_Context = aContext
        ' Instance info, user level and language are taken from the context once, here.
        SetInstanceInfo(aContext.SystemTag, aContext.DtmDeviceInfo.DeviceVersion)
        SetUserLevel(CInt(aContext.UserInformation.UserLevel))
        ' The context's language identifier becomes its two-letter ISO code; for example, a German
        ' culture gives "de".
        SetLanguageId(New Globalization.CultureInfo(aContext.CurrentLanguageId).TwoLetterISOLanguageName)
    End Sub

    Private Sub New(ByVal aEnvironment As CDtmAppEnvironment, ByVal aComServer As ICommunication, ByVal aDatabaseProvider As IDatabaseProvider)
        ' Used only by Clone. The base copies the given environment with another communication
        ' server and database provider, and the context reference is shared.
        MyBase.New(aEnvironment, aComServer, aDatabaseProvider)
        m_Context = aEnvironment.m_Context
    End Sub

    Public Overrides Function Clone(ByVal aComServer As ICommunication, ByVal aDatabaseProvider As IDatabaseProvider) As CAppEnvironment
        Return New CDtmAppEnvironment(Me, aComServer, aDatabaseProvider)
    End Function

    ''' <summary>
    ''' The DTM keeps no event log of its own.
    ''' </summary>
    Public Overrides Function CreateEventLog() As LANTAVIA.Libraries.EventLog.IEventLog
        Return Nothing
    End Function

    Public Overrides Function GetConfigValue(ByVal aKey As String, ByVal aDefaultValue As Object) As Object
        ' The context answers from the settings it read from the installation folder in
        ' CDeviceDtm's constructor, and it also gets aDefaultValue.
        Return m_Context.GetConfigValue(aKey, aDefaultValue)
    End Function

    Public Overrides Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As MessageBoxButtons, ByVal a_Icon As MessageBoxIcon, ByVal a_defaultButton As MessageBoxDefaultButton) As DialogResult
        ' Shown directly, with no owner window.
        Return MessageBox.Show(a_strMessage, a_strCaption, a_buttons, a_Icon, a_defaultButton)
    End Function

    ''' <summary>
    ''' TrcError is traced as critical, TrcHigh as warning, the others as information.
    ''' </summary>
    Public Overrides Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As TSeverity)
        ' TrcOff messages are dropped before the tracer is reached.
        If a_severity = TSeverity.TrcOff Then Return
        ' Any severity other than TrcError and TrcHigh stays Information. The two checks exclude
        ' each other, so their order does not matter.
        Dim severity As ITracer.RTSeverity = ITracer.RTSeverity.Information
        If a_severity = TSeverity.TrcError Then severity = ITracer.RTSeverity.Critical
        If a_severity = TSeverity.TrcHigh Then severity = ITracer.RTSeverity.Warning
        m_Context.Tracer.ReportMessage(a_strMessage, severity)
    End Sub

    Public Overrides ReadOnly Property MainAssembly() As Reflection.Assembly
        Get
            ' CDeviceDtm's constructor sets DtmInterface before Initialize, and GetType gives the
            ' runtime type, so this is the assembly of the concrete DTM that derives from
            ' CDeviceDtm.
            Return m_Context.DtmInterface.GetType().Assembly
        End Get
    End Property

    Public Overrides ReadOnly Property PrivateDialogEnabled() As Boolean
        Get
            Return m_Context.PrivateDialogEnabled
        End Get
    End Property

    Public Overrides ReadOnly Property AppropriateGuiLabel() As String
        Get
            Return m_Context.SystemGuiLabel
        End Get
    End Property

    Public Overrides ReadOnly Property AppPath() As String
        Get
            Return m_Context.XmlHelpers.AppPath
        End Get
    End Property

    Public Overrides ReadOnly Property UserDataPath() As String
        Get
            ' The current user's roaming application data folder, not a folder taken from the
            ' context.
            Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        End Get
    End Property

    ''' <summary>
    ''' The DTM keeps no property stores.
    ''' </summary>
    Public Overrides Function GetPropertyStore(ByVal a_strName As String, ByVal a_bPersistent As Boolean) As IPropertyStore
        Return Nothing
    End Function

    Public Overrides Function GetDictionaryText(ByVal a_strKey As String) As String
        ' Texts are looked up in the "DTMDataModel" dictionary of the context's translator.
        Return m_Context.Translator.GetText(a_strKey, "DTMDataModel")
    End Function

End Class

''' <summary>
''' A private function's argument: a parameter of the DTM.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmFunctionArgument
    Implements IFunctionArgument

    ''' <summary>
    ''' Every property reads or writes this parameter directly, so each one follows the parameter's
    ''' current state.
    ''' </summary>
    Private m_Parameter As CDtmParameter

    Public Sub New(ByVal aParameter As CDtmParameter)
        m_Parameter = aParameter
    End Sub

    Public ReadOnly Property Name() As String Implements IFunctionArgument.Name
        Get
            ' Name is the parameter's Label, while ID and CommunicationItem both give the
            ' parameter's Name.
            Return m_Parameter.Label
        End Get
    End Property

    Public ReadOnly Property ID() As String Implements IFunctionArgument.ID
        Get
            Return m_Parameter.Name
        End Get
    End Property

    Public Property Value() As String Implements IFunctionArgument.Value
        Get
            Return m_Parameter.ValueText
        End Get
        Set(ByVal value As String)
            ' The parameter parses the text itself.
            m_Parameter.ValueFromString(value)
        End Set
    End Property

    Public Property IntValue() As Integer Implements IFunctionArgument.IntValue
        Get
            ' Converts the raw Value, not ValueText, with the invariant culture. A text "12" gives
            ' 12, a text "1.5" throws a FormatException, and a Double 2.5 rounds to the even 2.
            Return Convert.ToInt32(m_Parameter.Value, Globalization.CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As Integer)
            ' Written as invariant text, so ValueFromString gets the same digits in any culture.
            m_Parameter.ValueFromString(value.ToString(Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    Public ReadOnly Property DoubleValue() As Double Implements IFunctionArgument.DoubleValue
        Get
            ' With the invariant culture, the text "1.5" gives 1.5 whatever the user's culture is.
            Return Convert.ToDouble(m_Parameter.Value, Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property DefaultValue() As String Implements IFunctionArgument.DefaultValue
        Get
            Return m_Parameter.DefaultValue
        End Get
    End Property

    Public ReadOnly Property Unit() As String Implements IFunctionArgument.Unit
        Get
            Return m_Parameter.Unit
        End Get
    End Property

    Public ReadOnly Property Edit() As String Implements IFunctionArgument.Edit
        Get
            Return m_Parameter.Edit
        End Get
    End Property

    Public ReadOnly Property Conversion() As String Implements IFunctionArgument.Conversion
        Get
            ' A parameter is given no conversion.
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' The name under which the private function's communication reads and writes it.
    ''' </summary>
    Public ReadOnly Property CommunicationItem() As String Implements IFunctionArgument.CommunicationItem
        Get
            Return m_Parameter.Name
        End Get
    End Property

    ''' <summary>
    ''' The entries "value:text" of an enum.
    ''' </summary>
    Public ReadOnly Property RawDisplayList() As String() Implements IFunctionArgument.RawDisplayList
        Get
            ' One text per entry of Values, in their order. Example: key "0" with value "Off"
            ' gives "0:Off".
            Return m_Parameter.Values.Select(Function(entry As KeyValuePair(Of String, String)) entry.Key & ":" & entry.Value).ToArray()
        End Get
    End Property

    Public ReadOnly Property [Class]() As TArgumentClass Implements IFunctionArgument.Class
        Get
            ' Only a DataType of exactly "enum" gives the combo class; every other type is edited
            ' as text.
            Return If(m_Parameter.DataType = "enum", TArgumentClass.combo, TArgumentClass.edit)
        End Get
    End Property

    Public Property ParameterFlags() As TParameterFlags Implements IFunctionArgument.ParameterFlags
        Get
            ' The stored flags are combined with the parameter's live lock and modified state,
            ' which the setter does not change. Flags set without acLocked still read back with
            ' acLocked while the parameter is locked.
            Dim flags As TParameterFlags = m_Parameter.ParameterFlags
            If m_Parameter.IsLocked Then flags = flags Or TParameterFlags.acLocked
            If m_Parameter.IsModified Then flags = flags Or TParameterFlags.acModified
            Return flags
        End Get
        Set(ByVal value As TParameterFlags)
            m_Parameter.ParameterFlags = value
        End Set
    End Property

    Public Property TreeItemFlags() As TTreeItemFlags Implements IFunctionArgument.TreeItemFlags
        Get
            Return m_Parameter.TreeItemFlags
        End Get
        Set(ByVal value As TTreeItemFlags)
            m_Parameter.TreeItemFlags = value
        End Set
    End Property

End Class

''' <summary>
''' A constant among a private function's arguments (a text in quotes in the function link): its
''' value is the text; it has no ID, name or communication item.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmConstantArgument
    Implements IFunctionArgument

    Public Sub New(ByVal aText As String)
        ' The text is kept as it is; IntValue and DoubleValue parse it again on each read.
        Value = aText
    End Sub

    Public Property Value() As String Implements IFunctionArgument.Value

    Public Property IntValue() As Integer Implements IFunctionArgument.IntValue
        Get
            ' Example: "5" gives 5, and a text that is not an integer throws a FormatException.
            Return Convert.ToInt32(Value, Globalization.CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As Integer)
            ' Setting IntValue replaces the text with the invariant digits.
            Me.Value = value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    Public ReadOnly Property DoubleValue() As Double Implements IFunctionArgument.DoubleValue
        Get
            Return Convert.ToDouble(Value, Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    ''' <summary>
    ''' A constant has no parameter behind it, so these texts are all empty.
    ''' </summary>
    Public ReadOnly Property Name() As String = "" Implements IFunctionArgument.Name
    Public ReadOnly Property ID() As String = "" Implements IFunctionArgument.ID
    Public ReadOnly Property DefaultValue() As String = "" Implements IFunctionArgument.DefaultValue
    Public ReadOnly Property Unit() As String = "" Implements IFunctionArgument.Unit
    Public ReadOnly Property Edit() As String = "" Implements IFunctionArgument.Edit
    Public ReadOnly Property Conversion() As String = "" Implements IFunctionArgument.Conversion
    Public ReadOnly Property CommunicationItem() As String = "" Implements IFunctionArgument.CommunicationItem
    ''' <summary>
    ''' An empty array rather than Nothing.
    ''' </summary>
    Public ReadOnly Property RawDisplayList() As String() = New String() {} Implements IFunctionArgument.RawDisplayList
    Public ReadOnly Property [Class]() As TArgumentClass = TArgumentClass.edit Implements IFunctionArgument.Class
    ''' <summary>
    ''' These flags hold whatever is set and are zero until then; nothing marks a constant as locked
    ''' or modified.
    ''' </summary>
    Public Property ParameterFlags() As TParameterFlags Implements IFunctionArgument.ParameterFlags
    Public Property TreeItemFlags() As TTreeItemFlags Implements IFunctionArgument.TreeItemFlags

End Class
