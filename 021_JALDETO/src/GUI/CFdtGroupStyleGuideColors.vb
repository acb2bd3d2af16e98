' Holds shared, writable button colors for the FDT group style guide, all of which currently
' default to light gray.
Imports System.Drawing

Namespace GUI
Public Class CFdtGroupStyleGuideColors

#Region "Private Members"

    Public Shared COLOR_FDT_BTN_PRESSED As Color = Drawing.Color.LightGray
    Public Shared COLOR_FDT_BTN_UNPRESSED As Color = Drawing.Color.LightGray
    Public Shared COLOR_FDT_BTN_DISABLED As Color = Drawing.Color.LightGray

#End Region

End Class
End Namespace
