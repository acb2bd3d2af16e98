Imports System.IO

Namespace GUI
    ''' <summary>
    ''' The colours of the style guide in force (CStyleGuideInfo, from XMLData\DTMCommon.xml beside
    ''' the library): the manufacturer's colours (CJaldetoStyleGuideColors) under the Jaldeto style
    ''' guide, the system's neutral colours under any other.
    ''' </summary>
    Public Class CStyleGuideColors

        Private Shared m_StyleGuide As eStyleGuide = eStyleGuide.UnknownStyleGuide

        Private Shared ReadOnly Property IsJaldetoStyleGuide() As Boolean
            Get
                If m_StyleGuide = eStyleGuide.UnknownStyleGuide Then
                    m_StyleGuide = CStyleGuideInfo.GetCurrentStyleGuide(Path.GetDirectoryName(GetType(CStyleGuideColors).Assembly.Location))
                End If
                Return m_StyleGuide = eStyleGuide.JaldetoStyleGuide
            End Get
        End Property

        Public Shared ReadOnly Property COLOR_BACK_APP_AREA() As Color
            Get
                If IsJaldetoStyleGuide Then Return CJaldetoStyleGuideColors.COLOR_JALDETO_BACK_APP_AREA
                Return SystemColors.Window
            End Get
        End Property

        Public Shared ReadOnly Property COLOR_NAVIGATION() As Color
            Get
                If IsJaldetoStyleGuide Then Return CJaldetoStyleGuideColors.COLOR_JALDETO_NAVIGATION
                Return SystemColors.Control
            End Get
        End Property

        Public Shared ReadOnly Property COLOR_BACK_ORIENTATION() As Color
            Get
                If IsJaldetoStyleGuide Then Return CJaldetoStyleGuideColors.COLOR_JALDETO_BACK_ORIENTATION
                Return SystemColors.Control
            End Get
        End Property
    End Class

    ''' <summary>
    ''' What the manufacturer's identity is shown with.
    ''' </summary>
    Public Class ManufacturerInfo
        ''' <summary>
        ''' The identification area (the wizard's navigation bar) takes the navigation colour.
        ''' </summary>
        Public Shared ReadOnly Property IdentificationAreaBackColor() As Color
            Get
                Return CStyleGuideColors.COLOR_NAVIGATION
            End Get
        End Property
    End Class
End Namespace
