Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports MIDETRA.DTM.PrivateFunctions

Namespace GUI.Controls
    ''' <summary>
    ''' One parameter as caption, entry and unit (the caption takes Splitter1Pos, the unit
    ''' Splitter2Pos percent of the width). Value is the parameter's value as the device has it
    ''' (numbers in invariant culture); a number is shown times the conversion factor plus the offset
    ''' and formatted by Edit (a C format such as "%.2f", or the negative number of decimals). An
    ''' entry by the user that is valid becomes Value and raises DataChangedByUser; a number that
    ''' cannot be read sets DataState to ERROR.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Class CParameterControl
        Inherits System.Windows.Forms.UserControl
        Implements IJaldetoCtrl

        ''' <summary>
        ''' ShowValue shows the combo box for Combo and the text box for the other two types.
        ''' </summary>
        Public Enum e_ParamType
            ''' <summary>A number.</summary>
            Value
            ''' <summary>One of the entries "number:text" of FuncArg's RawDisplayList.</summary>
            Combo
            ''' <summary>A text of at most StringLength characters.</summary>
            [String]
        End Enum

        ''' <summary>
        ''' ERROR is set only by a text in Value mode that does not read as a number; each ShowValue
        ''' and each valid entry set OK again.
        ''' </summary>
        Public Enum e_DataState
            OK
            [ERROR]
        End Enum

        ''' <summary>
        ''' Raised only for changes made by the user, after Value is updated; setting Value, FuncArg
        ''' or the other properties does not raise it, as ShowValue holds m_Updating.
        ''' </summary>
        Public Event DataChangedByUser(ByVal Sender As CParameterControl)

        Private m_CaptionLabel As New Label
        Private m_UnitLabel As New Label
        Private WithEvents m_TextBox As New TextBox
        Private WithEvents m_ComboBox As New ComboBox
        ''' <summary>
        ''' The choice numbers, index for index with the combo box items; Value holds one of these
        ''' numbers, not the text shown.
        ''' </summary>
        Private m_ComboNumbers As New List(Of String)
        Private m_ControlType As e_ParamType = e_ParamType.Value
        Private m_DataState As e_DataState = e_DataState.OK
        ''' <summary>
        ''' The device's value as text, numbers in invariant culture; the text box or combo box is
        ''' always derived from it by ShowValue.
        ''' </summary>
        Private m_Value As String = String.Empty
        ''' <summary>
        ''' With the default factor 1 and no conversion method, the shown number equals the
        ''' device's.
        ''' </summary>
        Private m_Conversion As Double = 1
        Private m_Edit As String = String.Empty
        Private m_StringLength As Integer = 256
        Private m_Splitter1Pos As Integer = 30
        Private m_Splitter2Pos As Integer = 30
        Private m_AppEnv As IAppEnvironment
        Private m_FuncArg As IFunctionArgument
        ''' <summary>
        ''' When set, ConversionScale calls this method for factor and offset instead of using
        ''' m_Conversion.
        ''' </summary>
        Private m_ConversionMethod As MethodInfo
        Private m_ConversionArgs() As IFunctionArgument
        Private m_TranslatorKey As String = String.Empty
        ''' <summary>
        ''' True while ShowValue writes into the entries, so that the change events it causes are
        ''' not taken as the user's input.
        ''' </summary>
        Private m_Updating As Boolean = False

        Public Sub New()
            MyBase.New()
            m_CaptionLabel.Dock = DockStyle.Left
            m_CaptionLabel.TextAlign = ContentAlignment.MiddleLeft
            m_UnitLabel.Dock = DockStyle.Right
            m_UnitLabel.TextAlign = ContentAlignment.MiddleLeft
            m_TextBox.Dock = DockStyle.Fill
            m_ComboBox.Dock = DockStyle.Fill
            m_ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
            ' Both entries fill the middle between the labels; ShowValue keeps only the one for
            ' ControlType visible.
            Controls.AddRange(New Control() {m_TextBox, m_ComboBox, m_CaptionLabel, m_UnitLabel})
            ShowValue()
        End Sub

        Public Property Caption() As String
            Get
                Return m_CaptionLabel.Text
            End Get
            Set(ByVal Value As String)
                m_CaptionLabel.Text = Value
            End Set
        End Property

        Public Property Unit() As String
            Get
                Return m_UnitLabel.Text
            End Get
            Set(ByVal Value As String)
                m_UnitLabel.Text = Value
            End Set
        End Property

        Public Property ControlType() As e_ParamType
            Get
                Return m_ControlType
            End Get
            Set(ByVal Value As e_ParamType)
                m_ControlType = Value
                ShowValue()
            End Set
        End Property

        Public ReadOnly Property DataState() As e_DataState
            Get
                Return m_DataState
            End Get
        End Property

        ''' <summary>
        ''' The factor from the device's value to the shown one, unless a conversion method is set.
        ''' </summary>
        Public Property Conversion() As Double
            Get
                Return m_Conversion
            End Get
            Set(ByVal Value As Double)
                m_Conversion = Value
                ShowValue()
            End Set
        End Property

        Public Property Edit() As String
            Get
                Return m_Edit
            End Get
            Set(ByVal Value As String)
                m_Edit = Value
                ShowValue()
            End Set
        End Property

        Public Property StringLength() As Integer
            Get
                Return m_StringLength
            End Get
            Set(ByVal Value As Integer)
                m_StringLength = Value
                ShowValue()
            End Set
        End Property

        Public Property Splitter1Pos() As Integer
            Get
                Return m_Splitter1Pos
            End Get
            Set(ByVal Value As Integer)
                m_Splitter1Pos = Value
                PerformLayout()
            End Set
        End Property

        Public Property Splitter2Pos() As Integer
            Get
                Return m_Splitter2Pos
            End Get
            Set(ByVal Value As Integer)
                m_Splitter2Pos = Value
                PerformLayout()
            End Set
        End Property

        Public Property AppEnv() As IAppEnvironment
            Get
                Return m_AppEnv
            End Get
            Set(ByVal Value As IAppEnvironment)
                m_AppEnv = Value
            End Set
        End Property

        ''' <summary>
        ''' The parameter shown: its value, name, unit and, for a choice, its entries.
        ''' </summary>
        Public Property FuncArg() As IFunctionArgument
            Get
                Return m_FuncArg
            End Get
            Set(ByVal Value As IFunctionArgument)
                m_FuncArg = Value
                m_ComboNumbers.Clear()
                m_ComboBox.Items.Clear()
                ' Each entry "number:text" splits at the colon: the first part is stored, the last
                ' shown, so "2:mm" gives number "2" and text "mm", and an entry with no colon
                ' serves as both.
                If Not Value.RawDisplayList Is Nothing Then
                    For Each entry As String In Value.RawDisplayList
                        Dim parts() As String = entry.Split(":"c)
                        m_ComboNumbers.Add(parts(0))
                        m_ComboBox.Items.Add(parts(parts.Length - 1))
                    Next
                End If
                ' Caption and Unit are overwritten here, so a caption translated before FuncArg is
                ' set is lost until the next SetLanguage.
                Caption = Value.Name
                Unit = Value.Unit
                m_Value = Value.Value
                ShowValue()
            End Set
        End Property

        Public Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal Value As String)
                ' Does not raise DataChangedByUser; a value that no choice holds leaves the combo
                ' box without a selection.
                m_Value = Value
                ShowValue()
            End Set
        End Property

        Public ReadOnly Property IntValue() As Integer
            Get
                Dim number As Double = 0
                ' A value that does not read as a number gives 0; CInt rounds half to even, so
                ' "2.5" gives 2 and "3.5" gives 4, and a number beyond the Integer range throws.
                Double.TryParse(m_Value, NumberStyles.Float, CultureInfo.InvariantCulture, number)
                Return CInt(number)
            End Get
        End Property

        ''' <summary>
        ''' The conversion factor and offset become the result of the public shared function
        ''' a_Function(a_args As IFunctionArgument(), a_env As IAppEnvironment) As Double() of the
        ''' library a_Dll beside DtmLib, called with a_args and AppEnv whenever the value is
        ''' converted; a_args(0), a choice, is the unit of the shown value.
        ''' </summary>
        Public Sub SetConversionMethodInfo(ByVal a_Dll As String, ByVal a_Function As String, ByVal a_args() As IFunctionArgument)
            ' The library is looked up in the folder of the assembly that holds this control.
            Dim library As [Assembly] = [Assembly].LoadFrom(Path.Combine(Path.GetDirectoryName(GetType(CParameterControl).Assembly.Location), a_Dll))
            For Each libraryType As Type In library.GetExportedTypes()
                ' The first exported type with a public shared method of that name wins; its
                ' parameters are not compared here.
                Dim method As MethodInfo = libraryType.GetMethod(a_Function, BindingFlags.Public Or BindingFlags.Static)
                If Not method Is Nothing Then
                    m_ConversionMethod = method
                    m_ConversionArgs = a_args
                    ' The shown value is converted anew at once with the new method.
                    ShowValue()
                    Return
                End If
            Next
            ' When no type holds the method, the exception leaves any earlier conversion method in
            ' force.
            Throw New MissingMethodException(a_Dll, a_Function)
        End Sub

        ''' <summary>
        ''' Factor and offset from the device's value to the shown one; with a conversion method
        ''' the unit shown is the text of its unit argument's choice.
        ''' </summary>
        Private Function ConversionScale() As Double()
            ' Without a method the offset is 0: Conversion 1000 shows a device value "0.5" as 500.
            If m_ConversionMethod Is Nothing Then Return New Double() {m_Conversion, 0}
            ' Finds the unit argument's choice whose number is its current value: Value "2" with
            ' entries "1:m" and "2:mm" finds "2:mm", and the unit shown becomes "mm"; a missing
            ' list counts as empty.
            Dim unit As String = Array.Find(If(m_ConversionArgs(0).RawDisplayList, New String() {}), Function(entry As String) entry.StartsWith(m_ConversionArgs(0).Value & ":"))
            If unit IsNot Nothing Then Me.Unit = unit.Substring(unit.IndexOf(":"c) + 1)
            ' The method's result must hold the factor at index 0 and the offset at index 1; it is
            ' called anew on each conversion, so it follows the current unit.
            Return CType(m_ConversionMethod.Invoke(Nothing, New Object() {m_ConversionArgs, m_AppEnv}), Double())
        End Function

        Private Function FormatNumber(ByVal a_Number As Double) As String
            Dim decimals As Integer
            ' An Edit holding "%" goes to the C-style formatter; a negative integer n gives -n
            ' fixed decimals, so "-2" shows 3.14159 as "3.14".
            If m_Edit.Contains("%") Then
                Return SAMSON.CommonTools2.CAnsiCFormatter.formatString(m_Edit, a_Number)
            ElseIf Integer.TryParse(m_Edit, decimals) AndAlso decimals < 0 Then
                Return a_Number.ToString("F" & (-decimals).ToString(), CultureInfo.InvariantCulture)
            End If
            ' An empty Edit, 0, a positive number or any other text falls back to the invariant
            ' default format.
            Return a_Number.ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Shows Value in the entry that fits the type.
        ''' </summary>
        Private Sub ShowValue()
            m_Updating = True
            ' Each redisplay clears an earlier ERROR, even though the entry that caused it is
            ' replaced.
            m_DataState = e_DataState.OK
            m_ComboBox.Visible = m_ControlType = e_ParamType.Combo
            m_TextBox.Visible = Not m_ComboBox.Visible
            Select Case m_ControlType
                Case e_ParamType.Value
                    ' The text limit set for the String type is lifted again for numbers.
                    m_TextBox.MaxLength = Short.MaxValue
                    Dim number As Double
                    If Double.TryParse(m_Value, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                        Dim scale() As Double = ConversionScale()
                        ' Shown = value × factor + offset: value "2" with factor 10 and offset 5
                        ' shows 25, formatted by Edit.
                        m_TextBox.Text = FormatNumber(number * scale(0) + scale(1))
                    Else
                        ' A value that is not a number is shown as it is.
                        m_TextBox.Text = m_Value
                    End If
                Case e_ParamType.String
                    m_TextBox.MaxLength = m_StringLength
                    m_TextBox.Text = m_Value
                Case e_ParamType.Combo
                    ' IndexOf gives -1 for a value that no choice holds, which leaves the combo
                    ' box without a selection.
                    m_ComboBox.SelectedIndex = m_ComboNumbers.IndexOf(m_Value)
            End Select
            m_Updating = False
        End Sub

        Private Sub m_TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.TextChanged
            If m_Updating Then Return
            If m_ControlType = e_ParamType.Value Then
                Dim number As Double
                ' The entry must use a point as decimal separator: "1,5" does not read and sets
                ' ERROR, leaving Value unchanged and raising no event.
                If Not Double.TryParse(m_TextBox.Text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                    m_DataState = e_DataState.ERROR
                    Return
                End If
                Dim scale() As Double = ConversionScale()
                ' The reverse of ShowValue: shown 25 with factor 10 and offset 5 gives device
                ' value 2, written in round-trip format so that no digits are lost.
                m_Value = ((number - scale(1)) / scale(0)).ToString("R", CultureInfo.InvariantCulture)
            Else
                ' A String entry is taken as typed; the text box's MaxLength already holds it to
                ' StringLength characters.
                m_Value = m_TextBox.Text
            End If
            m_DataState = e_DataState.OK
            RaiseEvent DataChangedByUser(Me)
        End Sub

        Private Sub m_ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_ComboBox.SelectedIndexChanged
            ' A cleared selection (index -1) is ignored, so Value keeps its last choice.
            If m_Updating OrElse m_ComboBox.SelectedIndex < 0 Then Return
            m_Value = m_ComboNumbers(m_ComboBox.SelectedIndex)
            RaiseEvent DataChangedByUser(Me)
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            ' Both label widths are percentages of the current width with integer division: Width
            ' 250 and 30 percent give 75 pixels; they are set before the base layout so that
            ' docking uses them.
            m_CaptionLabel.Width = Width * m_Splitter1Pos \ 100
            m_UnitLabel.Width = Width * m_Splitter2Pos \ 100
            MyBase.OnLayout(e)
        End Sub

        Public Property TranslatorKey() As String Implements IJaldetoCtrl.TranslatorKey
            Get
                Return m_TranslatorKey
            End Get
            Set(ByVal Value As String)
                m_TranslatorKey = Value
            End Set
        End Property

        Public Sub SetLanguage(ByVal a_translator As CJaldetoPrivateGUITranslator) Implements IJaldetoCtrl.SetLanguage
            ' Only the caption is translated; the unit and the choice texts stay as FuncArg gave
            ' them.
            If m_TranslatorKey <> String.Empty Then
                Caption = a_translator.GetEntry(m_TranslatorKey)
            End If
        End Sub
    End Class
End Namespace
