' Shows one device variable's name, formatted value and unit from an array of function arguments
' at fixed positions. The status label and box are hidden at start-up but are still filled on
' every update. UpdateValues moves calls from other threads onto the UI thread, writes the
' controls, and then rotates the state icon a quarter turn as a refresh tick. SetCommError swaps
' the icon for a disturbed-connection image and raises a flag. The next update then restores the
' normal icon rather than rotating it.
Namespace Methods.StandardMeasurementValueViews
Public Class CStandardMeasurementValueViewNoStatus
    Inherits System.Windows.Forms.UserControl
    Implements JALDETO.Methods.MeasurementValueView.IMeasuredValueControl

    'update GUI in thread safe way
    Public Delegate Sub DUpdateValues(ByVal a_FuncArgs() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument)

#Region "Constant"
    ''' <summary>
    ''' Positions within a_FuncArgs. Index 5 is still read even though the status controls are
    ''' hidden, so every array needs at least six elements.
    ''' </summary>
    Protected Const PARAMETER_DISPLAY_OPTION As Integer = (0)
    Protected Const PARAMETER_DEVICE_VARIABLE_VALUE As Integer = (1)
    Protected Const PARAMETER_DEVICE_VARIABLE_LRV As Integer = (2)
    Protected Const PARAMETER_DEVICE_VARIABLE_URV As Integer = (3)
    Protected Const PARAMETER_DEVICE_VARIABLE_UNIT As Integer = (4)
    Protected Const PARAMETER_DEVICE_VARIABLE_STATUS As Integer = (5)
#End Region

    'helper for cyclic refresh symbol
    Private m_CommDisturbed As Boolean = False

#Region "Standard User Control Functions"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyInitialize()
    End Sub

    'Private variables for the Property methods
    Private _UseConversionFactor As Boolean = False

    ''' <summary>
    ''' The status controls are only hidden, not removed, because UpdateValues still writes their
    ''' text. The icon is a fresh bitmap that the swap methods dispose when they replace it.
    ''' </summary>
    Private Sub MyInitialize()
        Me.ForeColor = Color.Black
        pbx_StateIcon.Image = My.Resources.dynamic_value.ToBitmap()
        lbl_Status.Visible = False
        tbx_Status.Visible = False

    End Sub

    'return the string of a combobox of a a_FuncArgs 
    Private Function GetComboboxValue(ByVal a_FuncArgs As MIDETRA.DTM.PrivateFunctions.IFunctionArgument) As String
        ' Entries take the form "code:text". With IntValue 1 and entries "0:Off" and "1:On", the
        ' result is "On". The prefix must convert with CInt, and a matching entry needs a colon.
        Dim i As Integer

        For i = 0 To a_FuncArgs.RawDisplayList.Length - 1
            Dim parts() As String = a_FuncArgs.RawDisplayList(i).Split(":"c)
            If CInt(parts(0)) = a_FuncArgs.IntValue Then
                Return parts(1)
            End If
        Next i

        ' The fallback when no code matches or the list is empty.
        Return "#NDEF#"
    End Function

    'rotate Symbol
    Private Sub RotateCyclicRefreshSymbol()
        ' After an error, the normal icon is restored once and the flag is cleared. The old image
        ' is disposed only after the PictureBox holds the new one.
        If m_CommDisturbed = True Then
            Dim oldImage As System.Drawing.Image = pbx_StateIcon.Image
            pbx_StateIcon.Image = My.Resources.dynamic_value.ToBitmap()
            If oldImage IsNot Nothing Then oldImage.Dispose()
            m_CommDisturbed = False
        Else
            ' Rotating the bitmap in place does not repaint the PictureBox, so Refresh is
            ' required. After four updates the icon is back in its original orientation.
            pbx_StateIcon.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
            pbx_StateIcon.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' The flag set here is cleared by the next RotateCyclicRefreshSymbol.
    ''' </summary>
    Public Sub SetCommError() Implements MeasurementValueView.IMeasuredValueControl.SetCommError
        Dim oldImage As System.Drawing.Image = pbx_StateIcon.Image
        pbx_StateIcon.Image = My.Resources.Connection_Disturbed.ToBitmap()
        If oldImage IsNot Nothing Then oldImage.Dispose()
        m_CommDisturbed = True
    End Sub

#End Region

#Region "Language Support"

    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
    End Sub

    Public ReadOnly Property TranslationFilename() As String Implements MeasurementValueView.IMeasuredValueControl.TranslationFilename
        Get
            Return "DtmLibDictionary"
        End Get
    End Property

#End Region

    Public Overridable Sub UpdateValues(ByVal a_FuncArgs() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument) Implements Methods.MeasurementValueView.IMeasuredValueControl.UpdateValues
        'thread safe 
        If Me.InvokeRequired Then
            ' Invoke blocks until the UI thread has run the call. AddressOf binds virtually, so a
            ' derived override also runs on the UI thread. Exceptions from the marshalled call are
            ' discarded.
            Try
                Me.Invoke(New DUpdateValues(AddressOf UpdateValues), New Object() {a_FuncArgs})
            Catch ex As Exception
            End Try
            ' The controls were already updated on the UI thread, so this caller thread stops
            ' here.
            Exit Sub
        End If

        '' Update ValueView
        lbl_Value.Text = a_FuncArgs(PARAMETER_DEVICE_VARIABLE_VALUE).Name

        ' The literal text "NaN" bypasses conversion and formatting.
        If a_FuncArgs(PARAMETER_DEVICE_VARIABLE_VALUE).Value = "NaN" Then
            tbx_Value.Text = a_FuncArgs(PARAMETER_DEVICE_VARIABLE_VALUE).Value
        Else
            If UseConversionFactor Then
                'get ConversionFactor and check if it's able to convert it to double
                Dim ConversionFactor As Double
                ' Parsing uses the current culture, and an empty or invalid Conversion falls back
                ' to 1. For example, a factor of 0.1 with DoubleValue 250 shows 25, formatted with
                ' the Edit pattern.
                If Double.TryParse(a_FuncArgs(PARAMETER_DEVICE_VARIABLE_VALUE).Conversion, ConversionFactor) = False Then
                    ConversionFactor = 1
                End If
                tbx_Value.Text = SAMSON.CommonTools2.CAnsiCFormatter.formatString(a_FuncArgs(PARAMETER_DEVICE_VARIABLE_VALUE).Edit, (a_FuncArgs(PARAMETER_DEVICE_VARIABLE_VALUE).DoubleValue * ConversionFactor))
            Else
                tbx_Value.Text = SAMSON.CommonTools2.CAnsiCFormatter.formatString(a_FuncArgs(PARAMETER_DEVICE_VARIABLE_VALUE).Edit, a_FuncArgs(PARAMETER_DEVICE_VARIABLE_VALUE).DoubleValue)
            End If
        End If

        ' The unit text is taken from the value argument.
        lbl_Unit.Text = a_FuncArgs(PARAMETER_DEVICE_VARIABLE_VALUE).Unit
        lbl_Status.Text = a_FuncArgs(PARAMETER_DEVICE_VARIABLE_STATUS).Name
        ' A combo status is translated from its integer code to text, and any other class shows
        ' its raw Value.
        If a_FuncArgs(PARAMETER_DEVICE_VARIABLE_STATUS).Class = MIDETRA.DTM.PrivateFunctions.TArgumentClass.combo Then
            tbx_Status.Text = GetComboboxValue(a_FuncArgs(PARAMETER_DEVICE_VARIABLE_STATUS))
        Else
            tbx_Status.Text = a_FuncArgs(PARAMETER_DEVICE_VARIABLE_STATUS).Value
        End If

        'rotate refreshtime symbol
        RotateCyclicRefreshSymbol()
    End Sub

    ''' <summary>
    ''' Checked on each update, so a change is only visible after the next UpdateValues.
    ''' </summary>
    Public Property UseConversionFactor() As Boolean
        Get
            Return _UseConversionFactor
        End Get
        Set(ByVal value As Boolean)
            _UseConversionFactor = value
        End Set
    End Property

End Class

End Namespace
