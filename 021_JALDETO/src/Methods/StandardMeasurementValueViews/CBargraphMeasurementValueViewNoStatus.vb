Namespace Methods.StandardMeasurementValueViews
Public Class CBargraphMeasurementValueViewNoStatus

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyInitialize()
    End Sub

    Private Sub MyInitialize()
        ' The designer places the bar at the status row's position, so the status controls are
        ' hidden to avoid overlap.
        CJaldetoValueBar1.BarColor = Color.FromArgb(0, 93, 168)
        lbl_Status.Visible = False
        tbx_Status.Visible = False
    End Sub


    ''' <summary>
    ''' Indices 1, 2 and 3 are the value, lower range and upper range positions used by the base
    ''' class.
    ''' </summary>
    Public Overrides Sub UpdateValues(ByVal a_FuncArgs() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument)
        MyBase.UpdateValues(a_FuncArgs)
        ' From another thread the base class has run this override on the UI thread already.
        If Me.InvokeRequired Then Exit Sub
        ' Range and value are scaled by the same factor, so the bar's relative position is
        ' unchanged. For example, LRV 0, URV 10 and value 5 with factor 100 give a 0..1000 scale
        ' at 500.
        If UseConversionFactor = True Then
            'get ConversionFactor and check if it's able to convert it to double
            Dim ConversionFactor As Double
            If Double.TryParse(a_FuncArgs(1).Conversion, ConversionFactor) = False Then
                ConversionFactor = 1
            End If

            'Bargraph
            CJaldetoValueBar1.ScaleMin = a_FuncArgs(2).DoubleValue * ConversionFactor
            CJaldetoValueBar1.ScaleMax = a_FuncArgs(3).DoubleValue * ConversionFactor
            CJaldetoValueBar1.Value = a_FuncArgs(1).DoubleValue * ConversionFactor
        Else
            CJaldetoValueBar1.ScaleMin = a_FuncArgs(2).DoubleValue
            CJaldetoValueBar1.ScaleMax = a_FuncArgs(3).DoubleValue
            CJaldetoValueBar1.Value = a_FuncArgs(1).DoubleValue
        End If
    End Sub

End Class

End Namespace
