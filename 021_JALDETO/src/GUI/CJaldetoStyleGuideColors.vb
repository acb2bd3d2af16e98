' Supplies the application's style guide colors, loading them lazily from the DTMCommon.xml file
' in the installation directory on first property access. Each property checks whether the app
' area color is still the black default and, if so, calls ReadStyleGuideColors. That method scans
' the DTM_GUI_APP_AREA table for BACKCOLOR and SEPARATOR_BACKCOLOR rows and converts their Entry
' text with GetColor. The shared fields act as the cache that every property reads, and the logo
' color is set at the end of each read.
Imports System.Drawing
Imports System.Reflection
Imports IXRIRIO.TurboDataSet

Namespace GUI
Public Class CJaldetoStyleGuideColors

#Region "Private Members"

    ''' <summary>
    ''' All fields start as black, which the properties treat as meaning the colors have not been
    ''' read yet.
    ''' </summary>
    Private Shared m_ColorBtnPressed As Color = Color.Black
    Private Shared m_ColorBtnUnpressed As Color = Color.Black
    Private Shared m_ColorBtnDisabled As Color = Color.Black
    Private Shared m_ColorJaldetoLogo As Color = Color.Black
    Private Shared m_ColorBackground As Color = Color.Black
    Private Shared m_ColorNavigation As Color = Color.Black
    Private Shared m_ColorBackOrientation As Color = Color.Black
    Private Shared m_ColorBackAppArea As Color = Color.Black

#End Region

#Region "Properties"

    Public Shared ReadOnly Property COLOR_JALDETO_BTN_PRESSED() As Drawing.Color

        Get
            ' Only the app area color is tested, so if the file leaves it black (no BACKCOLOR row,
            ' or a black value) the file is read again on every property access.
            If m_ColorBackAppArea = Color.Black Then ReadStyleGuideColors()

            Return m_ColorBtnPressed
        End Get
    End Property

    Public Shared ReadOnly Property COLOR_JALDETO_BTN_UNPRESSED() As Drawing.Color

        Get
            If m_ColorBackAppArea = Color.Black Then ReadStyleGuideColors()

            Return m_ColorBtnUnpressed
        End Get
    End Property

    Public Shared ReadOnly Property COLOR_JALDETO_BTN_DISABLED() As Drawing.Color

        Get
            If m_ColorBackAppArea = Color.Black Then ReadStyleGuideColors()

            Return m_ColorBtnDisabled
        End Get
    End Property

    Public Shared ReadOnly Property COLOR_JALDETO_LOGO() As Drawing.Color

        Get
            If m_ColorBackAppArea = Color.Black Then ReadStyleGuideColors()

            Return m_ColorJaldetoLogo
        End Get
    End Property

    Public Shared ReadOnly Property COLOR_JALDETO_BACKGROUND() As Drawing.Color

        Get
            If m_ColorBackAppArea = Color.Black Then ReadStyleGuideColors()

            Return m_ColorBackground
        End Get
    End Property

    Public Shared ReadOnly Property COLOR_JALDETO_NAVIGATION() As Drawing.Color

        Get
            If m_ColorBackAppArea = Color.Black Then ReadStyleGuideColors()

            Return m_ColorNavigation
        End Get
    End Property

    Public Shared ReadOnly Property COLOR_JALDETO_BACK_ORIENTATION() As Drawing.Color

        Get
            If m_ColorBackAppArea = Color.Black Then ReadStyleGuideColors()

            Return m_ColorBackOrientation
        End Get
    End Property

    Public Shared ReadOnly Property COLOR_JALDETO_BACK_APP_AREA() As Drawing.Color

        Get
            If m_ColorBackAppArea = Color.Black Then ReadStyleGuideColors()

            Return m_ColorBackAppArea
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Later matching rows overwrite earlier ones, and a key that never appears leaves its fields
    ''' black. BACKCOLOR feeds the app area and the pressed and unpressed buttons, while
    ''' SEPARATOR_BACKCOLOR feeds the background, navigation, orientation and disabled buttons.
    ''' </summary>
    Private Shared Sub ReadStyleGuideColors()

        Dim iStyleTab As CTurboDataTable
        Dim iStyleGuideDT As New CTurboDataSet
        iStyleGuideDT.readXml(GetInstallationDir() + "XMLData\DTMCommon.xml")

        iStyleTab = iStyleGuideDT.getTable("DTM_GUI_APP_AREA")
        For i As Integer = 0 To iStyleTab.rowCount - 1

            If iStyleTab.getItem("Key", i) = "BACKCOLOR" Then

                m_ColorBackAppArea = GetColor((iStyleTab.getItem("Entry", i)))
                m_ColorBtnPressed = GetColor((iStyleTab.getItem("Entry", i)))
                m_ColorBtnUnpressed = GetColor((iStyleTab.getItem("Entry", i)))

            ElseIf iStyleTab.getItem("Key", i) = "SEPARATOR_BACKCOLOR" Then

                m_ColorBackground = GetColor((iStyleTab.getItem("Entry", i)))
                m_ColorNavigation = GetColor((iStyleTab.getItem("Entry", i)))
                m_ColorBackOrientation = GetColor((iStyleTab.getItem("Entry", i)))
                m_ColorBtnDisabled = GetColor((iStyleTab.getItem("Entry", i)))
            End If
        Next i

        ' The logo color is a fixed value and is not read from the file.
        m_ColorJaldetoLogo = Color.FromArgb(&H4A, &H4A, &H4A)
    End Sub

    Private Shared Function GetInstallationDir() As String

        Dim iIXRIRIO As Assembly = Assembly.GetExecutingAssembly()
        ' Removing the assembly file name leaves the directory with its trailing separator, so a
        ' relative path can be appended directly.
        Return iIXRIRIO.Location.Replace("DtmLib.dll", "")

    End Function

    ''' <summary>
    ''' Expects three comma-separated components. Spaces are dropped, and if 0x appears anywhere,
    ''' each 0x prefix becomes &amp;H so CInt reads it as hex; for example, '0x10, 32, 0x08' gives
    ''' 16, 32, 8. Fewer than three parts, or values outside 0 to 255, raise an exception.
    ''' </summary>
    Private Shared Function GetColor(ByVal a_RgbValue As String) As drawing.color

        Dim iR As String
        Dim iG As String
        Dim iB As String
        Dim iActRGB As String

        If a_RgbValue.IndexOf("0x") > -1 Then

            iActRGB = a_RgbValue.Replace(" ", "")
            iR = iActRGB.Split(","c)(0).Replace("0x", "&H")
            iG = iActRGB.Split(","c)(1).Replace("0x", "&H")
            iB = iActRGB.Split(","c)(2).Replace("0x", "&H")
        Else

            iActRGB = a_RgbValue.Replace(" ", "")
            iR = iActRGB.Split(","c)(0)
            iG = iActRGB.Split(","c)(1)
            iB = iActRGB.Split(","c)(2)
        End If

        Return Color.FromArgb(CInt(iR), CInt(iG), CInt(iB))
    End Function

#End Region

End Class
End Namespace
