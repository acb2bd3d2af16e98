' Decides which style guide the application uses by reading a manufacturer code from the
' DTMCommon.xml file under the application path. GetCurrentStyleGuide checks that the file exists
' and delegates to GetManufCodeFromDtmCommonXml, which looks up the STYLEGUIDE_CODE row of the
' DTM_GUI_SPECIAL table. The enum values double as the recognised codes.
Imports System.IO
Imports IXRIRIO.TurboDataSet

Namespace GUI
Public Enum eStyleGuide
    UnknownStyleGuide = -1
    FdtGroupStyleGuide = 0

    'Manufacturer Code
    HoneywellStyleGuide = 23
    SiemensStyleGuide = 42
    JaldetoStyleGuide = 69
    CalsaVoStyleGuide = 130
End Enum

Public Class CStyleGuideInfo

    ''' <summary>
    ''' Falls back to the FDT group style guide when the file is missing or reading it throws, so
    ''' UnknownStyleGuide is never returned.
    ''' </summary>
    Public Shared Function GetCurrentStyleGuide(ByVal a_AppPath As String) As eStyleGuide

        Dim iRetVal As eStyleGuide = eStyleGuide.UnknownStyleGuide

        Try
            If File.Exists(System.IO.Path.Combine(a_AppPath, "XMLData\DTMCommon.xml")) Then

                iRetVal = GetManufCodeFromDtmCommonXml(a_AppPath)
            Else
                iRetVal = eStyleGuide.FdtGroupStyleGuide
            End If

            Return iRetVal
        Catch ex As Exception
            iRetVal = eStyleGuide.FdtGroupStyleGuide
            Return iRetVal
        End Try

    End Function

    Private Shared Function GetManufCodeFromDtmCommonXml(ByVal a_AppPath As String) As eStyleGuide

        Dim iDTMPath As String
        Dim iTurboDataSet As CTurboDataSet
        Dim iTurboDataTable As CTurboDataTable

        iDTMPath = Path.Combine(a_AppPath, "XMLData\DTMCommon.xml")
        iTurboDataSet = New CTurboDataSet

        iTurboDataSet.readXml(iDTMPath)
        If iTurboDataSet Is Nothing = False Then

            iTurboDataTable = iTurboDataSet.getTable("DTM_GUI_SPECIAL")

            If iTurboDataTable Is Nothing = False Then

                Dim iKeyIndex As Integer = iTurboDataTable.indexOfColumn("Key")

                Dim iRowIndexStyleGuideId As Integer = iTurboDataTable.findRowIndex(iKeyIndex, "STYLEGUIDE_CODE")

                ' Both the column index and the row index must be non-negative before the entry is
                ' read; otherwise the FDT group style guide is used.
                If iKeyIndex >= 0 And iRowIndexStyleGuideId >= 0 Then

                    Dim iEntryStyleGuideId As Integer

                    Try
                        ' A non-numeric entry fails the conversion and is caught below, which
                        ' again gives the FDT group style guide.
                        iEntryStyleGuideId = CType(iTurboDataTable.getItem("Entry", iRowIndexStyleGuideId), Integer)

                        ' Codes -1 and 0 and any unlisted number, such as 99, map to the FDT group
                        ' style guide, while the listed manufacturer codes map to themselves.
                        Select Case iEntryStyleGuideId
                            Case -1, 0
                                Return eStyleGuide.FdtGroupStyleGuide
                            Case eStyleGuide.HoneywellStyleGuide
                                Return eStyleGuide.HoneywellStyleGuide
                            Case eStyleGuide.SiemensStyleGuide
                                Return eStyleGuide.SiemensStyleGuide
                            Case eStyleGuide.CalsaVoStyleGuide
                                Return eStyleGuide.CalsaVoStyleGuide
                            Case eStyleGuide.JaldetoStyleGuide
                                Return eStyleGuide.JaldetoStyleGuide
                            Case Else
                                Return eStyleGuide.FdtGroupStyleGuide
                        End Select

                    Catch ex As Exception
                        Return eStyleGuide.FdtGroupStyleGuide
                    End Try
                Else
                    Return eStyleGuide.FdtGroupStyleGuide
                End If
            Else
                Return eStyleGuide.FdtGroupStyleGuide
            End If
        Else
            Return eStyleGuide.FdtGroupStyleGuide
        End If

    End Function

End Class
End Namespace
