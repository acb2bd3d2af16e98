' Plots output current in mA against an x value (labelled Flow by default) through a straight line
' that maps Value0Percent to Current0Percent and Value100Percent to Current100Percent. Every
' property setter stores its value and calls UpdateCtrl. UpdateCtrl clears the first chart group,
' samples the curve into two blue series through GetSeriesLists and sets the x-axis bounds. It
' then adds the gray 0%/100% lines, the red error-current line and finally the two curves. The two
' curves differ only in the width of the band around zero that is held at the zero-flow current.
' Both are then shaped by the range edges, the polarity mode and a last clamp to
' CurrentMin..CurrentMax. The three triangle markers are created on the first rebuild and only
' moved and retitled afterwards.
Imports System.ComponentModel
Imports C1.Win.C1Chart
Imports System.Drawing
Namespace GUI.Controls
Public Class CGDCCurrentOutput
#Region "Constants"
    ''' <summary>
    ''' Pixel width and height of the square triangle images used as line markers.
    ''' </summary>
    Private Const MARKER_SIZE As Integer = 9
#End Region
#Region "Declarations"
    ''' <summary>
    ''' Chooses how the curve is shaped on each side of zero x; read in GetSeriesLists and
    ''' Get0FlowCurrentValue.
    ''' </summary>
    Private m_Polarity As ePolarity = ePolarity.Both
    ''' <summary>
    ''' RangeMin and RangeMax are percentages of the Value0Percent-to-Value100Percent span, not x
    ''' values: with the defaults -120 maps to -5 + 10 / 100 * (-120) = -17.
    ''' </summary>
    Private m_RangeMin As Double = -120.0
    Private m_RangeMax As Double = 120.0
    ''' <summary>
    ''' The two x values that map onto Current0Percent and Current100Percent; they must differ,
    ''' since GetCurrentValue divides by their difference.
    ''' </summary>
    Private m_Value0Percent As Double = -5.0
    Private m_Value100Percent As Double = 5.0
    ''' <summary>
    ''' Also percentages of the span: with the defaults LFC gives 0.2 and LFCHyst 0.1 in x units.
    ''' </summary>
    Private m_LFC As Double = 2.0
    Private m_LFCHyst As Double = 1.0
    Private m_Current0Percent As Double = 4.0
    Private m_Current100Percent As Double = 20.0
    ''' <summary>
    ''' Clamp limits applied last to every curve point and to the zero-flow current.
    ''' </summary>
    Private m_CurrentMin As Double = 3.8
    Private m_CurrentMax As Double = 20.5

    Private m_XAxisUnit As String = "Flow"

    ''' <summary>
    ''' Height in mA of the red horizontal line; the default lies below CurrentMin, so it sits under
    ''' the lowest point of the curve.
    ''' </summary>
    Private m_ErrorCurrent As Double = 3.5

    Private m_ToolTipTextErrorCurrent As String = "Error Current"
    Private m_ToolTipTextCurrent0Percent As String = "Current 0%"
    Private m_ToolTipTextCurrent100Percent As String = " Current 100%"

    ''' <summary>
    ''' Created on the first rebuild, then only moved and retitled on later rebuilds.
    ''' </summary>
    Private m_ErrorCurrentLabel As C1.Win.C1Chart.Label = Nothing
    Private m_0PercentCurrentLabel As C1.Win.C1Chart.Label = Nothing
    Private m_100PercentCurrentLabel As C1.Win.C1Chart.Label = Nothing

    ''' <summary>
    ''' Positive flattens the curve where x is at or below zero, Negative where x is at or above
    ''' zero, Both leaves it as sampled, and AbsoluteValue mirrors it by mapping the absolute x
    ''' value.
    ''' </summary>
    Enum ePolarity
        Positive
        Negative
        Both
        AbsoluteValue
    End Enum
#End Region
#Region "Constructors"
    ''' <summary>
    ''' MyInitialize reads and fills C1Chart1, so it runs only after InitializeComponent.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyInitialize()
    End Sub
#End Region
#Region "Methods"
    ''' <summary>
    ''' The fixed y-axis setup comes first, then the first full rebuild with the default field
    ''' values.
    ''' </summary>
    Private Sub MyInitialize()
        InitializeChart()
        UpdateCtrl()
    End Sub
    Private Sub InitializeChart()
        'setup chart
        Me.C1Chart1.ChartArea.AxisY.Min = 0.0
        ' The y axis is fixed at 0 to 24 mA, leaving room above the default CurrentMax of 20.5 and
        ' around the error current of 3.5.
        Me.C1Chart1.ChartArea.AxisY.Max = 24.0
        Me.C1Chart1.ChartArea.AxisX.Alignment = StringAlignment.Far
        Me.C1Chart1.ChartArea.AxisY.Text = "[" & "mA" & "]"
        Me.C1Chart1.ChartArea.AxisY.Alignment = StringAlignment.Far
        Me.C1Chart1.ChartArea.AxisY.Rotation = RotationEnum.Rotate0
    End Sub
    ''' <summary>
    ''' Rebuilds the whole chart from the field values; since every setter calls it, setting several
    ''' properties rebuilds once per property. Clearing the series list first keeps reference and
    ''' curve series from piling up across rebuilds.
    ''' </summary>
    Public Sub UpdateCtrl()

        '*** now set x-axis ***
        Me.C1Chart1.ChartArea.AxisX.Text = "[" & Me.XAxisUnit & "]"
        Dim currentSpan As Double = Math.Max(Math.Abs(Me.Value0Percent), Math.Abs(Me.Value100Percent))

        '*** remove current series from chart
        C1Chart1.ChartGroups(0).ChartData.SeriesList.Clear()

        '*** get series lists for current chart ***
        Dim tmpSeriesLists As C1.Win.C1Chart.ChartDataSeries() = GetSeriesLists()

        'set the correct x-axis range from -x% to +y%
        Dim tmpSpan As Double = Me.Value100Percent - Me.Value0Percent
        ' The axis reaches 10 percent of the span beyond RangeMin and RangeMax: with the defaults,
        ' span 10 gives -5 + 0.1 * (-130) = -18 and -5 + 0.1 * 130 = 8.
        Dim tmpValue0Percent As Double = Me.Value0Percent + tmpSpan / 100.0 * (Me.RangeMin - 10.0)
        Dim tmpValue100Percent As Double = Me.Value0Percent + tmpSpan / 100.0 * (Me.RangeMax + 10.0)

        ' The bounds are assigned here, before the reference lines and markers below read
        ' AxisX.Min and Max, so those span the current bounds. In AbsoluteValue mode the axis is
        ' mirrored, giving -8 to 8 with the defaults.
        If (Me.Polarity = ePolarity.AbsoluteValue) Then
            Me.C1Chart1.ChartArea.AxisX.Max = tmpValue100Percent
            Me.C1Chart1.ChartArea.AxisX.Min = (-1.0) * tmpValue100Percent

        Else
            Me.C1Chart1.ChartArea.AxisX.Max = tmpValue100Percent
            Me.C1Chart1.ChartArea.AxisX.Min = tmpValue0Percent

        End If

        ' *** set current range series ***
        SetCurrentRangeSeries()

        ' *** set error current series ***
        SetErrorCurrentSeries()

        '*** add current series to chart ***
        C1Chart1.ChartGroups(0).ChartData.SeriesList.Add(tmpSeriesLists(0))
        C1Chart1.ChartGroups(0).ChartData.SeriesList.Add(tmpSeriesLists(1))

    End Sub
    ''' <summary>
    ''' Current used on the flattened side in Positive and Negative modes. It starts from the
    ''' current at x = 0 (12 mA by default). If the whole range lies on one side of zero, it takes
    ''' the nearer range edge instead, then clamps. Example: RangeMin 60 with the defaults gives a
    ''' range start of -5 + 0.1 * 60 = 1, so 1.6 * 1 + 12 = 13.6 mA.
    ''' </summary>
    Private Function Get0FlowCurrentValue() As Double
        Dim tmpValue As Double = GetCurrentValue(0.0)
        Dim tmpValue0Percent As Double = Me.Value0Percent + (Me.Value100Percent - Me.Value0Percent) / 100.0 * Me.RangeMin
        Dim tmpValue100Percent As Double = Me.Value0Percent + (Me.Value100Percent - Me.Value0Percent) / 100.0 * Me.RangeMax

        If (Me.Polarity = ePolarity.AbsoluteValue) Then
            If (tmpValue0Percent >= 0.0) Then
                tmpValue = GetCurrentValue(Math.Abs(tmpValue0Percent))
                tmpValue = GetCurrentValue(Math.Abs(tmpValue0Percent))
            End If
        Else
            If (tmpValue0Percent >= 0.0) Then
                tmpValue = GetCurrentValue(tmpValue0Percent)
                tmpValue = GetCurrentValue(tmpValue0Percent)
            End If
        End If

        ' A range ending at or below zero uses that upper edge; this runs after the check above,
        ' so it overrides it when both hold.
        If (tmpValue100Percent <= 0.0) Then

            tmpValue = GetCurrentValue(tmpValue100Percent)
            tmpValue = GetCurrentValue(tmpValue100Percent)
        End If


        ' Keeps the flat section inside the same limits as the curve points.
        If tmpValue >= Me.CurrentMax Then
            tmpValue = Me.CurrentMax

        ElseIf tmpValue <= Me.CurrentMin Then
            tmpValue = Me.CurrentMin
        End If
        If tmpValue >= Me.CurrentMax Then
            tmpValue = Me.CurrentMax

        ElseIf tmpValue <= Me.CurrentMin Then
            tmpValue = Me.CurrentMin
        End If

        Return tmpValue
    End Function
    ''' <summary>
    ''' Builds two blue series over 320 evenly spaced x samples, then corrects each point in turn:
    ''' the band around zero, the range edges, the polarity and last the current limits. Later steps
    ''' overwrite earlier ones.
    ''' </summary>
    Private Function GetSeriesLists() As C1.Win.C1Chart.ChartDataSeries()
        Dim tmpSeriesList As C1.Win.C1Chart.ChartDataSeries() = {New C1.Win.C1Chart.ChartDataSeries, New C1.Win.C1Chart.ChartDataSeries}
        tmpSeriesList(0).SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
        tmpSeriesList(0).LineStyle.Color = Color.Blue
        tmpSeriesList(1).SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
        tmpSeriesList(1).LineStyle.Color = Color.Blue
        Dim tmpFlow As Double
        Dim tmpCurrent As Double
        Dim tmpFlowSpanStep As Double
        Dim tmpFlowSpanStepCur As Double
        ' Sample count; the correction loop below uses the same count, indexing both series by
        ' position.
        Dim tmpAnzSpans As Integer = 320

        Dim tmpSpan As Double = Me.Value100Percent - Me.Value0Percent
        Dim tmpValue0Percent As Double = Me.Value0Percent + tmpSpan / 100.0 * (Me.RangeMin - 10.0)
        ' Samples start at the axis minimum but run to 19 percent of the span past RangeMax. With
        ' the defaults that is -18 to -5 + 0.1 * 139 = 8.9, in steps of 26.9 / 320 = 0.0840625, so
        ' the last sample is about 8.82, beyond the axis maximum of 8.
        Dim tmpValue100Percent As Double = Me.Value0Percent + tmpSpan / 100.0 * (Me.RangeMax + 19)
        tmpFlowSpanStep = (tmpValue100Percent - tmpValue0Percent) / tmpAnzSpans
        tmpFlow = tmpValue0Percent
        ' Band half-widths in x units: 10 / 100 * 2 = 0.2 and 10 / 100 * 1 = 0.1 with the
        ' defaults.
        Dim tmpValueAbsLFC As Double = (Me.Value100Percent - Me.Value0Percent) / 100.0 * Me.LFC
        Dim tmpValueAbsLFCHyst As Double = (Me.Value100Percent - Me.Value0Percent) / 100.0 * Me.LFCHyst
        ' Range edges in x units, -17 and 7 with the defaults; outside them the curve is held
        ' flat.
        Dim tmpValue0PercentRange As Double = Me.Value0Percent + (Me.Value100Percent - Me.Value0Percent) / 100.0 * Me.RangeMin
        Dim tmpValue100PercentRange As Double = Me.Value0Percent + (Me.Value100Percent - Me.Value0Percent) / 100.0 * Me.RangeMax
        'fill ranges with values

        If (Me.Polarity = ePolarity.AbsoluteValue) Then
            For i As Integer = 0 To tmpAnzSpans - 1
                'add dummy points to avoid segmented line
                tmpSeriesList(0).X.Add(tmpFlow)
                tmpSeriesList(0).Y.Add(GetCurrentValue(Math.Abs(tmpFlow)))

                tmpSeriesList(1).X.Add(tmpFlow)
                tmpSeriesList(1).Y.Add(GetCurrentValue(Math.Abs(tmpFlow)))

                tmpFlow += tmpFlowSpanStep

            Next
        Else
            For i As Integer = 0 To tmpAnzSpans - 1
                'add dummy points to avoid segmented line
                tmpSeriesList(0).X.Add(tmpFlow)
                tmpSeriesList(0).Y.Add(GetCurrentValue(tmpFlow))

                tmpSeriesList(1).X.Add(tmpFlow)
                tmpSeriesList(1).Y.Add(GetCurrentValue(tmpFlow))

                tmpFlow += tmpFlowSpanStep

            Next
        End If

        For i As Integer = 0 To tmpAnzSpans - 1

            'check for current values within LFC
            If CDbl(tmpSeriesList(0).X(i)) >= -(tmpValueAbsLFC) + tmpValueAbsLFCHyst And CDbl(tmpSeriesList(0).X(i)) <= 0.0 + (tmpValueAbsLFC) - tmpValueAbsLFCHyst Then
                tmpSeriesList(0).Y(i) = GetCurrentValue(0.0)
            End If

            If CDbl(tmpSeriesList(1).X(i)) >= -(tmpValueAbsLFC) - tmpValueAbsLFCHyst And CDbl(tmpSeriesList(1).X(i)) <= 0.0 + (tmpValueAbsLFC) + tmpValueAbsLFCHyst Then
                tmpSeriesList(1).Y(i) = GetCurrentValue(0.0)
            End If

            'correct ranges
            If Me.Polarity = ePolarity.AbsoluteValue Then
                ' Both series share the same X values, so series 0 decides for both. Points at or
                ' below the lower edge take that edge's current: 1.6 * (-17) + 12 = -15.2 by
                ' default, raised by the clamp to 3.8. In AbsoluteValue mode it is 1.6 * 17 + 12 =
                ' 39.2, cut to 20.5.
                If CDbl(tmpSeriesList(0).X(i)) <= tmpValue0PercentRange Then
                    tmpSeriesList(0).Y(i) = GetCurrentValue(Math.Abs(tmpValue0PercentRange))
                    tmpSeriesList(1).Y(i) = GetCurrentValue(Math.Abs(tmpValue0PercentRange))
                End If
            Else
                If CDbl(tmpSeriesList(0).X(i)) <= tmpValue0PercentRange Then
                    tmpSeriesList(0).Y(i) = GetCurrentValue(tmpValue0PercentRange)
                    tmpSeriesList(1).Y(i) = GetCurrentValue(tmpValue0PercentRange)
                End If
            End If
            ' The upper edge is not mirrored in any mode; with the defaults it gives 1.6 * 7 + 12
            ' = 23.2, clamped to 20.5.
            If CDbl(tmpSeriesList(0).X(i)) >= tmpValue100PercentRange Then
                tmpSeriesList(0).Y(i) = GetCurrentValue(tmpValue100PercentRange)
                tmpSeriesList(1).Y(i) = GetCurrentValue(tmpValue100PercentRange)
            End If

            'correct polarity
            Select Case Me.Polarity
                ' The flattened side overwrites any band and range values set above on that side.
                Case ePolarity.Positive
                    If (CDbl(tmpSeriesList(0).X(i)) <= 0.0) Then
                        tmpSeriesList(0).Y(i) = Get0FlowCurrentValue()
                        tmpSeriesList(1).Y(i) = Get0FlowCurrentValue()
                    End If
                Case ePolarity.Negative
                    If (CDbl(tmpSeriesList(0).X(i)) >= 0.0) Then
                        tmpSeriesList(0).Y(i) = Get0FlowCurrentValue()
                        tmpSeriesList(1).Y(i) = Get0FlowCurrentValue()
                    End If
                Case ePolarity.Both
                    'nothing should be done
                Case ePolarity.AbsoluteValue

            End Select

            'correct min/max values
            If CDbl(tmpSeriesList(0).Y(i)) >= Me.CurrentMax Then
                tmpSeriesList(0).Y(i) = Me.CurrentMax
            ElseIf CDbl(tmpSeriesList(0).Y(i)) <= Me.CurrentMin Then
                tmpSeriesList(0).Y(i) = Me.CurrentMin
            End If

            If CDbl(tmpSeriesList(1).Y(i)) >= Me.CurrentMax Then
                tmpSeriesList(1).Y(i) = Me.CurrentMax
            ElseIf CDbl(tmpSeriesList(1).Y(i)) <= Me.CurrentMin Then
                tmpSeriesList(1).Y(i) = Me.CurrentMin
            End If

        Next

        ' *** Return series with range values ***
        Return tmpSeriesList
    End Function
    ''' <summary>
    ''' Adds dark gray horizontal lines at Current0Percent and Current100Percent across the axis
    ''' bounds UpdateCtrl has just set, with east-pointing markers at the left end. Both labels are
    ''' created together under the single check on the 0 percent label.
    ''' </summary>
    Private Sub SetCurrentRangeSeries()


        Dim tmpCurrent0Series As New C1.Win.C1Chart.ChartDataSeries()
        Dim tmpCurrent100Series As New C1.Win.C1Chart.ChartDataSeries()

        ' *** initialize labels ***
        If m_0PercentCurrentLabel Is Nothing Then
            m_0PercentCurrentLabel = Me.C1Chart1.ChartLabels.LabelsCollection.AddNewLabel
            m_100PercentCurrentLabel = Me.C1Chart1.ChartLabels.LabelsCollection.AddNewLabel

            ' *** configure current 0 percent label ***
            With m_0PercentCurrentLabel
                .Size = New System.Drawing.Size(MARKER_SIZE, MARKER_SIZE)
                .Image = GetTriangleEast(Color.DarkGray, MARKER_SIZE)

                ' Label text is drawn transparent, leaving the triangle image as the visible
                ' marker.
                .Style.ForeColor = Color.Transparent
                ' Attaching by data coordinate ties the marker to the x/y values set below on each
                ' rebuild, so it follows axis and current changes.
                .AttachMethod = C1.Win.C1Chart.AttachMethodEnum.DataCoordinate
                .Visible = True
                .AttachMethodData.GroupIndex = 0
                .Connected = False
                .Offset = 0
                ' The East compass places the marker to the right of its attach point at the left
                ' axis bound.
                .Compass = LabelCompassEnum.East
            End With

            ' *** configure current 100 percent label ***
            With m_100PercentCurrentLabel
                .Size = New System.Drawing.Size(MARKER_SIZE, MARKER_SIZE)
                .Image = GetTriangleEast(Color.DarkGray, MARKER_SIZE)

                .Style.ForeColor = Color.Transparent
                .AttachMethod = C1.Win.C1Chart.AttachMethodEnum.DataCoordinate
                .Visible = True
                .AttachMethodData.GroupIndex = 0
                .Connected = False
                .Offset = 0
                .Compass = LabelCompassEnum.East
            End With
        End If

        'set current 0 percent series
        tmpCurrent0Series.LineStyle.Color = Color.DarkGray
        tmpCurrent0Series.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
        tmpCurrent100Series.LineStyle.Color = Color.DarkGray
        tmpCurrent100Series.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None

        ' One point at each axis bound makes a horizontal line spanning the visible x range.
        tmpCurrent0Series.X.Add(Me.C1Chart1.ChartArea.AxisX.Min)
        tmpCurrent0Series.Y.Add(Me.Current0Percent)
        tmpCurrent0Series.X.Add(Me.C1Chart1.ChartArea.AxisX.Max)
        tmpCurrent0Series.Y.Add(Me.Current0Percent)

        'set current 100 percent series
        tmpCurrent100Series.X.Add(Me.C1Chart1.ChartArea.AxisX.Min)
        tmpCurrent100Series.Y.Add(Me.Current100Percent)
        tmpCurrent100Series.X.Add(Me.C1Chart1.ChartArea.AxisX.Max)
        tmpCurrent100Series.Y.Add(Me.Current100Percent)

        'add series to chart
        Me.C1Chart1.ChartGroups(0).ChartData.SeriesList.Add(tmpCurrent0Series)
        Me.C1Chart1.ChartGroups(0).ChartData.SeriesList.Add(tmpCurrent100Series)

        ' *** configure chart ***
        With m_0PercentCurrentLabel
            ' The tooltip is reassigned on every rebuild, which is how the ToolTipText setters
            ' take effect.
            .AttachMethodData.X = Me.C1Chart1.ChartArea.AxisX.Min
            .AttachMethodData.Y = Me.Current0Percent
            .TooltipText = m_ToolTipTextCurrent0Percent
        End With

        ' *** configure chart ***
        With m_100PercentCurrentLabel
            .AttachMethodData.X = Me.C1Chart1.ChartArea.AxisX.Min
            .AttachMethodData.Y = Me.Current100Percent
            .TooltipText = m_ToolTipTextCurrent100Percent
        End With

    End Sub
    ''' <summary>
    ''' Adds the red horizontal line at ErrorCurrent and a west-pointing marker at the right end of
    ''' the axis, creating the label only on the first call.
    ''' </summary>
    Private Sub SetErrorCurrentSeries()


        Dim tmpErrorCurrentSeries As New C1.Win.C1Chart.ChartDataSeries()
        Dim tmpCurrentSeries As New C1.Win.C1Chart.ChartDataSeries()

        ' *** initialize labels ***
        If m_ErrorCurrentLabel Is Nothing Then
            m_ErrorCurrentLabel = Me.C1Chart1.ChartLabels.LabelsCollection.AddNewLabel

            ' *** configure error current label ***
            With m_ErrorCurrentLabel
                .Size = New System.Drawing.Size(MARKER_SIZE, MARKER_SIZE)
                .Image = GetTriangleWest(Color.Red, MARKER_SIZE)
                .Style.ForeColor = Color.Transparent
                .AttachMethod = C1.Win.C1Chart.AttachMethodEnum.DataCoordinate
                .Visible = True
                .AttachMethodData.GroupIndex = 0
                .Connected = False
                .Offset = 0
                .Compass = LabelCompassEnum.West
            End With

        End If

        'set error current series
        tmpErrorCurrentSeries.LineStyle.Color = Color.Red
        tmpErrorCurrentSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None

        tmpErrorCurrentSeries.X.Add(Me.C1Chart1.ChartArea.AxisX.Min)
        tmpErrorCurrentSeries.Y.Add(Me.ErrorCurrent)
        tmpErrorCurrentSeries.X.Add(Me.C1Chart1.ChartArea.AxisX.Max)
        tmpErrorCurrentSeries.Y.Add(Me.ErrorCurrent)

        'add series to chart
        Me.C1Chart1.ChartGroups(0).ChartData.SeriesList.Add(tmpErrorCurrentSeries)

        ' *** configure chart ***
        With m_ErrorCurrentLabel
            ' Attached at the axis maximum with a West compass, so the red marker faces the gray
            ' ones from the opposite edge.
            .AttachMethodData.X = Me.C1Chart1.ChartArea.AxisX.Max
            .AttachMethodData.Y = Me.ErrorCurrent
            .TooltipText = m_ToolTipTextErrorCurrent
        End With

    End Sub
    ''' <summary>
    ''' Inserts a point so X stays ascending, given that it already is, and returns the point's
    ''' index, or -1 if no slot is found. A value equal to the last X is appended after it. Example:
    ''' X = 1, 3, 5 and a_X = 4 reach the scan, which matches at index 1 (3 &lt;= 4 &lt; 5) and
    ''' inserts at index 2.
    ''' </summary>
    Private Function AddValueToSeries(ByVal a_SeriesList As C1.Win.C1Chart.ChartDataSeries, _
                                      ByVal a_X As Double, ByVal a_Y As Double) As Integer


        ' An empty series takes the point as its first, returning the index X.Add reports.
        If a_SeriesList.X.Length = 0 Then
            ' *** set first value ***
            ' --------------------
            AddValueToSeries = a_SeriesList.X.Add(a_X)
            a_SeriesList.Y.Add(a_Y)

        ElseIf a_SeriesList.X.Length > 0 AndAlso a_X >= CDbl(a_SeriesList.X(a_SeriesList.X.Length - 1)) Then
            ' *** set last value ***
            ' -------------------
            AddValueToSeries = a_SeriesList.X.Add(a_X)
            a_SeriesList.Y.Add(a_Y)

        ElseIf a_X < CDbl(a_SeriesList.X(0)) Then
            ' *** insert before the first value ***
            ' ---------------------------------
            a_SeriesList.X.Insert(0, a_X)
            a_SeriesList.Y.Insert(0, a_Y)
            AddValueToSeries = 0
        Else

            For tmpIndex As Integer = 0 To a_SeriesList.X.Length - 1

                If a_X >= CDbl(a_SeriesList.X(tmpIndex)) And a_X < CDbl(a_SeriesList.X(tmpIndex + 1)) Then
                    ' *** insert value ***
                    ' ---------------------------------
                    a_SeriesList.X.Insert(tmpIndex + 1, a_X)
                    a_SeriesList.Y.Insert(tmpIndex + 1, a_Y)
                    AddValueToSeries = tmpIndex + 1
                    Return AddValueToSeries
                End If
            Next
            AddValueToSeries = -1
        End If

    End Function
    ''' <summary>
    ''' Straight line through (Value0Percent, Current0Percent) and (Value100Percent,
    ''' Current100Percent): by default slope = 16 / 10 = 1.6 and intercept = -1.6 * 5 + 20 = 12, so
    ''' x = 0 gives 12 mA and x = -5 gives 4 mA. Equal endpoints divide by zero, which for Double
    ''' yields infinity or NaN, not an exception.
    ''' </summary>
    Private Function GetCurrentValue(ByVal a_FlowValue As Double) As Double

        Dim tmp_m As Double = (Me.Current100Percent - Me.Current0Percent) / (Me.m_Value100Percent - Me.m_Value0Percent)
        Dim tmp_b As Double = -1 * tmp_m * Me.Value100Percent + Me.Current100Percent

        Return tmp_m * a_FlowValue + tmp_b
    End Function
    ''' <summary>
    ''' Inverse of GetCurrentValue with the same slope and intercept: by default 20 mA gives (20 -
    ''' 12) / 1.6 = 5; equal currents give a zero slope and an infinite or NaN result.
    ''' </summary>
    Private Function GetFlowValue(ByVal a_CurrentValue As Double) As Double

        Dim tmp_m As Double = (Me.Current100Percent - Me.Current0Percent) / (Me.m_Value100Percent - Me.m_Value0Percent)
        Dim tmp_b As Double = -1 * tmp_m * Me.Value100Percent + Me.Current100Percent

        Return (a_CurrentValue - tmp_b) / tmp_m
    End Function
    ''' <summary>
    ''' Draws a filled right-pointing triangle on a square bitmap; the brush and Graphics are
    ''' disposed here, and the bitmap goes to the caller. For size 9 the tip is at (8, CInt(4.5)) =
    ''' (8, 4), since CInt rounds half to even.
    ''' </summary>
    Private Function GetTriangleEast(ByVal a_color As Color, ByVal a_size As Integer) As Image

        ' *** create 3 points for a "arrow east triangle" ***
        ' ------------------------------------------------

        'create image
        Dim tmpBmp As New Bitmap(a_size, a_size)
        Dim tmpDev As Graphics = Graphics.FromImage(tmpBmp)
        Dim tmpBrush As New SolidBrush(a_color)

        'create points
        Dim tmpPoints(2) As Point
        tmpPoints(0) = New Point(0, 0)
        tmpPoints(1) = New Point(a_size - 1, CInt(a_size / 2))
        tmpPoints(2) = New Point(0, a_size - 1)

        'draw image
        tmpDev.FillPolygon(tmpBrush, tmpPoints)
        tmpBrush.Dispose()
        tmpDev.Dispose()

        'return image
        Return tmpBmp

    End Function
    ''' <summary>
    ''' Mirror of GetTriangleEast: for size 9 the points are (8, 0), (0, 4) and (8, 8), so the tip
    ''' points left.
    ''' </summary>
    Private Function GetTriangleWest(ByVal a_color As Color, ByVal a_size As Integer) As Image

        ' *** create 3 points for a "arrow west triangle" ***
        ' ------------------------------------------------

        'create image
        Dim tmpBmp As New Bitmap(a_size, a_size)
        Dim tmpDev As Graphics = Graphics.FromImage(tmpBmp)
        Dim tmpBrush As New SolidBrush(a_color)

        'create points
        Dim tmpPoints(2) As Point
        tmpPoints(0) = New Point(a_size - 1, 0)
        tmpPoints(1) = New Point(0, CInt(a_size / 2))
        tmpPoints(2) = New Point(a_size - 1, a_size - 1)

        'draw image
        tmpDev.FillPolygon(tmpBrush, tmpPoints)
        tmpBrush.Dispose()
        tmpDev.Dispose()

        'return image
        Return tmpBmp

    End Function
#End Region
#Region "Properties"
    ''' <summary>
    ''' Each setter stores the value and rebuilds the chart at once through UpdateCtrl, even when
    ''' the value is unchanged.
    ''' </summary>
    Public Property Polarity() As CGDCCurrentOutput.ePolarity
        Get
            Return m_Polarity
        End Get
        Set(ByVal Value As CGDCCurrentOutput.ePolarity)
            m_Polarity = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property RangeMin() As Double
        Get
            Return m_RangeMin
        End Get
        Set(ByVal Value As Double)
            m_RangeMin = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property RangeMax() As Double
        Get
            Return m_RangeMax
        End Get
        Set(ByVal Value As Double)
            m_RangeMax = Value
            UpdateCtrl()
        End Set
    End Property
    ''' <summary>
    ''' Changing either endpoint moves the slope, the axis bounds, the band widths and every sample
    ''' position.
    ''' </summary>
    Public Property Value0Percent() As Double
        Get
            Return m_Value0Percent
        End Get
        Set(ByVal Value As Double)
            m_Value0Percent = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property Value100Percent() As Double
        Get
            Return m_Value100Percent
        End Get
        Set(ByVal Value As Double)
            m_Value100Percent = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property LFC() As Double
        Get
            Return m_LFC
        End Get
        Set(ByVal Value As Double)
            m_LFC = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property LFCHyst() As Double
        Get
            Return m_LFCHyst
        End Get
        Set(ByVal Value As Double)
            m_LFCHyst = Value
            UpdateCtrl()
        End Set
    End Property
    ''' <summary>
    ''' Current endpoints of the linear map; CurrentMin and CurrentMax then clip whatever it yields.
    ''' </summary>
    Public Property Current0Percent() As Double
        Get
            Return m_Current0Percent
        End Get
        Set(ByVal Value As Double)
            m_Current0Percent = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property Current100Percent() As Double
        Get
            Return m_Current100Percent
        End Get
        Set(ByVal Value As Double)
            m_Current100Percent = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property CurrentMin() As Double
        Get
            Return m_CurrentMin
        End Get
        Set(ByVal Value As Double)
            m_CurrentMin = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property CurrentMax() As Double
        Get
            Return m_CurrentMax
        End Get
        Set(ByVal Value As Double)
            m_CurrentMax = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property XAxisUnit() As String
        Get
            Return m_XAxisUnit
        End Get
        Set(ByVal Value As String)
            m_XAxisUnit = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property ErrorCurrent() As Double
        Get
            Return m_ErrorCurrent
        End Get
        Set(ByVal Value As Double)
            m_ErrorCurrent = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property ToolTipTextErrorCurrent() As String
        Get
            Return m_ToolTipTextErrorCurrent
        End Get
        Set(ByVal Value As String)
            m_ToolTipTextErrorCurrent = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property ToolTipTextCurrent0Percent() As String
        Get
            Return m_ToolTipTextCurrent0Percent
        End Get
        Set(ByVal Value As String)
            m_ToolTipTextCurrent0Percent = Value
            UpdateCtrl()
        End Set
    End Property
    Public Property ToolTipTextCurrent100Percent() As String
        Get
            Return m_ToolTipTextCurrent100Percent
        End Get
        Set(ByVal Value As String)
            m_ToolTipTextCurrent100Percent = Value
            UpdateCtrl()
        End Set
    End Property
#End Region

End Class
End Namespace
