Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports JALDETO.Methods
Imports ZedGraph

Namespace TrendViewer
    ''' <summary>
    ''' Plots the measured values (arguments as for CMeasurementValue) over time: while online it
    ''' reads them from the device and adds each good reading to its value's curve, keeping the
    ''' last MAX_POINTS.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Class CTrendViewer
        Inherits CRefreshedMeasuredValues

        Private Const MAX_POINTS As Integer = 600
        Private Const VALUE As Integer = 1
        Private Shared ReadOnly CURVE_COLORS As Color() = {Color.Blue, Color.Red, Color.Green, Color.DarkOrange, Color.Purple, Color.Brown}

        Private m_Chart As New ZedGraphControl
        Private m_Curves As New List(Of RollingPointPairList)
        Private m_Start As DateTime = DateTime.Now

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            m_Chart.Dock = DockStyle.Fill
            m_Chart.GraphPane.Title.IsVisible = False
            Controls.Add(m_Chart)
            For Each block As IFunctionArgument() In m_Business.MeasuredValues
                Dim points As New RollingPointPairList(MAX_POINTS)
                Dim color As Color = CURVE_COLORS(m_Curves.Count Mod CURVE_COLORS.Length)
                m_Chart.GraphPane.AddCurve(block(VALUE).Name & " [" & block(VALUE).Unit & "]", points, color, SymbolType.None)
                m_Curves.Add(points)
            Next
            SetLanguage(a_env.Language)
        End Sub

        Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
            MyBase.SetLanguage(a_strLanguage)
            m_Chart.GraphPane.XAxis.Title.Text = Translator.GetEntry("TrendViewer_Time")
            m_Chart.GraphPane.YAxis.Title.Text = Translator.GetEntry("TrendViewer_Value")
            m_Chart.Invalidate()
        End Sub

        ''' <summary>
        ''' Adds the current values at the seconds since the viewer started.
        ''' </summary>
        Protected Overrides Sub ShowReading()
            Dim seconds As Double = (DateTime.Now - m_Start).TotalSeconds
            For i As Integer = 0 To Math.Min(m_Curves.Count, m_Business.MeasuredValues.Count) - 1
                m_Curves(i).Add(seconds, m_Business.MeasuredValues(i)(VALUE).DoubleValue)
            Next
            m_Chart.AxisChange()
            m_Chart.Invalidate()
        End Sub
    End Class
End Namespace
