Namespace GUI.Controls
    ''' <summary>
    ''' A horizontal bar showing Value between ScaleMin and ScaleMax, with the scale ends written
    ''' below it. Unless ScaleFixed is set, the scale widens to take in a value outside it.
    ''' </summary>
    Public Class CJaldetoValueBar
        Inherits System.Windows.Forms.UserControl

        Private m_BarColor As Color = Color.Blue
        Private m_ScaleMin As Double = 0
        Private m_ScaleMax As Double = 100
        Private m_Value As Double = 0
        Private m_ScaleFixed As Boolean = False

        Public Sub New()
            MyBase.New()
            ' Everything is painted in OnPaint, double-buffered, and the control repaints on every
            ' resize because the bar's width follows Width.
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        End Sub

        Public Property BarColor() As Color
            Get
                Return m_BarColor
            End Get
            Set(ByVal Value As Color)
                m_BarColor = Value
                Invalidate()
            End Set
        End Property

        Public Property ScaleFixed() As Boolean
            Get
                Return m_ScaleFixed
            End Get
            Set(ByVal Value As Boolean)
                ' Takes effect at the next Value setting; it neither repaints nor narrows a scale
                ' that was widened before.
                m_ScaleFixed = Value
            End Set
        End Property

        Public Property ScaleMin() As Double
            Get
                Return m_ScaleMin
            End Get
            Set(ByVal Value As Double)
                ' Setting ScaleMin or ScaleMax does not widen the scale to take in the current
                ' value; OnPaint clamps the bar instead.
                m_ScaleMin = Value
                Invalidate()
            End Set
        End Property

        Public Property ScaleMax() As Double
            Get
                Return m_ScaleMax
            End Get
            Set(ByVal Value As Double)
                m_ScaleMax = Value
                Invalidate()
            End Set
        End Property

        Public Property Value() As Double
            Get
                Return m_Value
            End Get
            Set(ByVal Value As Double)
                m_Value = Value
                ' The scale only grows: with 0 to 100, Value 150 makes ScaleMax 150, and a later
                ' Value 50 keeps it at 150.
                If Not m_ScaleFixed Then
                    m_ScaleMin = Math.Min(m_ScaleMin, Value)
                    m_ScaleMax = Math.Max(m_ScaleMax, Value)
                End If
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ' The bar leaves one line of text plus 4 pixels below it for the scale ends, and is at
            ' least 1 pixel high however small the control.
            Dim barHeight As Integer = Math.Max(Height - Font.Height - 4, 1)
            Dim share As Double = 0
            ' An empty or inverted scale (ScaleMax not above ScaleMin) draws no fill rather than
            ' dividing by zero or by a negative span.
            If m_ScaleMax > m_ScaleMin Then
                ' Scale 0 to 200, Value 50 and Width 101 give share 0.25 and a fill 25 pixels
                ' wide; a value outside the scale fills nothing or everything.
                share = Math.Min(Math.Max((m_Value - m_ScaleMin) / (m_ScaleMax - m_ScaleMin), 0), 1)
            End If
            Using brush As New SolidBrush(m_BarColor)
                e.Graphics.FillRectangle(brush, 0, 0, CInt((Width - 1) * share), barHeight)
            End Using
            e.Graphics.DrawRectangle(Pens.Gray, 0, 0, Width - 1, barHeight)
            Using textBrush As New SolidBrush(ForeColor)
                e.Graphics.DrawString(m_ScaleMin.ToString(), Font, textBrush, 0, barHeight + 2)
                Dim maxText As String = m_ScaleMax.ToString()
                ' The maximum is right-aligned by measuring its text; the minimum starts at the
                ' left edge, both 2 pixels below the bar.
                e.Graphics.DrawString(maxText, Font, textBrush, Width - e.Graphics.MeasureString(maxText, Font).Width, barHeight + 2)
            End Using
        End Sub
    End Class
End Namespace
