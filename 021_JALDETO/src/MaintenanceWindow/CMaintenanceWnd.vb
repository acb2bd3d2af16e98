' A diagnostics window records a DTM's communication events in a grid and lists the assemblies
' reachable from the code that opened it. It can also list the global assembly cache using
' gacutil.exe and save or reload all four grids as sheets of one Excel workbook. Init must run
' first: it stores the tool folder that GetGACList later uses, and it fills the references and
' runtime-version grids. The window refuses any close request that does not come through
' ExternalCloseRequest.
Option Strict On
Option Explicit On 
Imports C1.Win.C1FlexGrid
Namespace MaintenanceWindow
Public Class CMaintenanceWnd

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Folder expected to contain gacutil.exe; it is empty until Init runs, so the GAC button
    ''' depends on Init having been called.
    ''' </summary>
    Private m_ApplicationPath As String
    ''' <summary>
    ''' Set only by ExternalCloseRequest; the Closing handler lets the form close only when this is
    ''' True.
    ''' </summary>
    Private m_ExternalCloseTrigger As Boolean = False
    ''' <summary>
    ''' Sheet names are shared by load and save, so a saved workbook reloads each grid from the
    ''' matching sheet.
    ''' </summary>
    Private Const COMM_LOG_SHEET As String = "Communication Log"
    Private Const REFERENCES_SHEET As String = "References"
    Private Const GAC_SHEET As String = "GAC files"
    Private Const OTHERINFOS_SHEET As String = "Other Informations"


    ''' <summary>
    ''' The GAC grid stays empty here; it is filled only when the user presses the GAC button.
    ''' </summary>
    Public Sub Init(ByVal ThisDTMIdentification As String, ByVal ApplicationPath As String)
        Me.txtParentDTM.Text = ThisDTMIdentification
        m_ApplicationPath = ApplicationPath

        ' This is the assembly containing the method that called Init, so the reference tree
        ' starts from the host code rather than from this window's assembly.
        Dim CallingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetCallingAssembly
        GetAllReferences(CallingAssembly)

        ' Runs after the references grid is filled so that its rows and columns fit the new text.
        btnAutoSizeRows_Click(Me, New System.EventArgs)

        'add framework version to OtherInfos
        Dim InfoStr As String()
        ' Environment.Version gives the common language runtime version, which is not always the
        ' same as the framework product number.
        InfoStr = New String() {"Running under .net framework", System.Environment.Version.ToString}
        fg_OtherInfos.AddItem(InfoStr)

    End Sub

    ''' <summary>
    ''' Each entry is stamped when the window takes it, on its own thread (the DTM's communication
    ''' events come on the runtime's threads). Transaction requests are logged only while
    ''' the checkbox is ticked, and other senders are ignored.
    ''' </summary>
    Public Sub DisplayInfo(ByVal src As MMaintenanceWindowEnums.MaintenanceMsgSender, ByVal Info As String)
        ' BeginInvoke queues the call on the UI thread and returns at once, so the caller does not
        ' wait for the grid. Calls from one thread keep their order.
        If InvokeRequired Then
            BeginInvoke(New Action(Of MMaintenanceWindowEnums.MaintenanceMsgSender, String)(AddressOf DisplayInfo), src, Info)
            Return
        End If
        Select Case src
            Case MMaintenanceWindowEnums.MaintenanceMsgSender.mmsOnConnectResponse
                Dim InfoStr As String() = New String() {Date.Now.ToShortDateString, Date.Now.ToLongTimeString, "OnConnectResponse", Info}
                fg1.AddItem(InfoStr)
            Case MMaintenanceWindowEnums.MaintenanceMsgSender.mmsOnDisconnectResponse
                Dim InfoStr As String() = New String() {Date.Now.ToShortDateString, Date.Now.ToLongTimeString, "OnDisconnectResponse", Info}
                fg1.AddItem(InfoStr)
            Case MMaintenanceWindowEnums.MaintenanceMsgSender.mmsOnTransactionResponse
                Dim InfoStr As String() = New String() {Date.Now.ToShortDateString, Date.Now.ToLongTimeString, "OnTransactionResponse", Info}
                fg1.AddItem(InfoStr)
            Case MMaintenanceWindowEnums.MaintenanceMsgSender.mmsOnAbort
                Dim InfoStr As String() = New String() {Date.Now.ToShortDateString, Date.Now.ToLongTimeString, "OnAbort", Info}
                fg1.AddItem(InfoStr)
            Case MMaintenanceWindowEnums.MaintenanceMsgSender.mmsTransactionRequest
                Dim InfoStr As String() = New String() {Date.Now.ToShortDateString, Date.Now.ToLongTimeString, "TransactionRequest", Info}
                ' Each fg1 row has four columns: short date, long time, event name and the message
                ' text.
                If cbx_LogTransactionRequests.Checked Then
                    fg1.AddItem(InfoStr)
                End If
        End Select

    End Sub

    Public Sub ExternalCloseRequest()
        ' The flag must be set before Close, because Close raises the Closing handler
        ' synchronously.
        m_ExternalCloseTrigger = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' One worklist entry: an assembly and whether its direct references have already been queued.
    ''' </summary>
    Private Structure TAssemblyListItem
        Public AssemblyObj As System.Reflection.Assembly
        Public AllReferencesAdded As Boolean
    End Structure

    ''' <summary>
    ''' Performs a breadth-first closure over assembly references, then writes one row per distinct
    ''' assembly. For example, suppose A references B and C, and B references C. The list goes from
    ''' [A] to [A,B,C]. When B is processed, C is already present, so it is not added again. C is
    ''' then processed and the loop ends.
    ''' </summary>
    Private Sub GetAllReferences(ByVal a_Ass As System.Reflection.Assembly)
        'Delegating work to ancillary functions

        Dim AssemblyList As TAssemblyListItem()
        ReDim AssemblyList(0)

        AssemblyList(0).AssemblyObj = a_Ass
        AssemblyList(0).AllReferencesAdded = False

        Dim itemID As Integer

        ' Checking completion first means GetNextAssemblyIndex always finds an unprocessed entry
        ' here, so its -1 result is never used as an index.
        Do Until AllReferencesAdded(AssemblyList)
            itemID = GetNextAssemblyIndex(AssemblyList)
            AddReferencesToList(AssemblyList(itemID).AssemblyObj, AssemblyList)
            AssemblyList(itemID).AllReferencesAdded = True
        Loop

        Dim strVers As String
        Dim strCult As String
        Dim strKeyToken As String
        Dim strName As String
        Dim link As String
        For Each ListItem As TAssemblyListItem In AssemblyList
            ' FullName has the form "Name, Version=x, Culture=y, PublicKeyToken=z"; each field
            ' after the name is the text after its "=".
            strName = ListItem.AssemblyObj.FullName.Split(CChar(","))(0)
            strVers = ListItem.AssemblyObj.FullName.Split(CChar(","))(1).Split(CChar("="))(1)
            strCult = ListItem.AssemblyObj.FullName.Split(CChar(","))(2).Split(CChar("="))(1)
            strKeyToken = ListItem.AssemblyObj.FullName.Split(CChar(","))(3).Split(CChar("="))(1)
            ' The Location column shows "GAC" for cache-loaded assemblies and the file path for
            ' all others.
            link = CStr(IIf(ListItem.AssemblyObj.GlobalAssemblyCache, "GAC", ListItem.AssemblyObj.Location))

            Dim InfoStr As String() = New String() {strName, strVers, strCult, strKeyToken, link}
            fg_References.AddItem(InfoStr)

        Next
    End Sub

    ''' <summary>
    ''' a_List is passed ByRef because ReDim Preserve creates a new array; without ByRef the caller
    ''' would keep the old, shorter array.
    ''' </summary>
    Private Sub AddReferencesToList(ByVal a_Ass As System.Reflection.Assembly, ByRef a_List As TAssemblyListItem())
        Dim RefInList As TAssemblyListItem
        For Each RefAss As System.Reflection.AssemblyName In a_Ass.GetReferencedAssemblies
            Try
                ' Loading resolves the reference by name. A reference that fails to load is
                ' skipped by the empty Catch, so it and its own references never appear in the
                ' grid.
                RefInList.AssemblyObj = System.Reflection.Assembly.Load(RefAss)
                RefInList.AllReferencesAdded = False
                If Not ListItemExist(RefInList, a_List) Then
                    ' Grows the array by one element and appends the entry as unprocessed, so the
                    ' outer loop will later queue its references.
                    ReDim Preserve a_List(a_List.Length)
                    a_List(a_List.Length - 1) = RefInList
                End If

            Catch ex As Exception
                ' avoid fatal error message for non convenient assemblies

            End Try
        Next
    End Sub

    Private Function GetNextAssemblyIndex(ByVal a_AssemblyList As TAssemblyListItem()) As Integer
        For ListItemID As Integer = 0 To a_AssemblyList.Length - 1
            If Not a_AssemblyList(ListItemID).AllReferencesAdded Then Return ListItemID
        Next

        Return -1
    End Function

    Private Function AllReferencesAdded(ByVal a_AssemblyList As TAssemblyListItem()) As Boolean
        For Each ListItem As TAssemblyListItem In a_AssemblyList
            If Not ListItem.AllReferencesAdded Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Identity is the full display name, so two versions of the same assembly count as separate
    ''' entries.
    ''' </summary>
    Private Function ListItemExist(ByVal a_ListItem As TAssemblyListItem, ByVal a_Assemblylist As TAssemblyListItem()) As Boolean
        For Each ListItem As TAssemblyListItem In a_Assemblylist
            If ListItem.AssemblyObj.FullName = a_ListItem.AssemblyObj.FullName Then Return True
        Next
        Return False
    End Function

    Private Sub GetGACList()
        ' ActionString records the last step reached, and the error box shows it in its caption.
        Dim ActionString As String = "Enter Method"
        Try
            Dim iLoop As Integer
            Dim shellPath As String
            Dim psi As ProcessStartInfo
            Dim objProcess As Process
            Dim allLines As String()
            Dim linesSplit As String()

            Cursor.Current = Cursors.WaitCursor

            shellPath = m_ApplicationPath
            ActionString = "Create Info for gacutil.exe call"
            ' The /lr switch makes gacutil print each cache entry followed by its reference lines;
            ' /nologo drops the banner.
            psi = New ProcessStartInfo(shellPath & "\gacutil.exe")
            psi.Arguments = "/lr /nologo"
            psi.RedirectStandardOutput = True
            psi.UseShellExecute = False
            psi.CreateNoWindow = True

            ' Row 0 is the fixed header row, so only data rows are removed and repeated clicks
            ' replace the list.
            If fg_GAC.Rows.Count > 1 Then
                fg_GAC.Rows.RemoveRange(1, fg_GAC.Rows.Count - 1)
            End If

            ActionString = "call gacutil.exe"
            objProcess = System.Diagnostics.Process.Start(psi)

            ActionString = "create a string array, remove tabs and CrLf"
            ' Output is read to the end before WaitForExit, so a full output pipe cannot block the
            ' child process while this thread waits. CrLf becomes ";" and the text is split into
            ' one element per output line.
            allLines = objProcess.StandardOutput.ReadToEnd.Replace(ControlChars.Tab, "").Replace(ControlChars.CrLf, ";").Split(CChar(";"))
            objProcess.WaitForExit()
            objProcess.Dispose()

            ActionString = "Remove blank spaces"
            For iLoop = 0 To allLines.Length - 1
                allLines(iLoop) = allLines(iLoop).TrimStart(CChar(" "))
            Next

            ActionString = "Remove ngen cache files"
            ' Keeps only the entries listed before the ngen cache header. The -2 also drops the
            ' blank line just above the header: with the header at index 10, the upper bound becomes 8
            ' and index 9 is discarded. Output without that exact header (newer or localized versions
            ' of the tool) ends the entries at its first blank line instead.
            Dim iNgenHeader As Integer = Array.IndexOf(allLines, "The cache of ngen files contains the following entries:")
            If iNgenHeader = -1 Then iNgenHeader = Array.IndexOf(allLines, "", 1) + 1
            ReDim Preserve allLines(iNgenHeader - 2)

            Dim strName As String
            Dim strVers As String
            Dim strCult As String
            Dim strKeyToken As String
            Dim strScheme As String
            Dim iSchemeLines As Integer

            ActionString = "Add values to FlexGrid"
            ' Starts at 1 because element 0 is the tool's heading line, not an entry.
            iLoop = 1
            Do While iLoop <= allLines.Length - 1
                ActionString = "Add line " & iLoop.ToString & ": " & allLines(iLoop)
                strName = allLines(iLoop).Split(CChar(","))(0)
                strVers = allLines(iLoop).Split(CChar(","))(1).Split(CChar("="))(1)
                strCult = allLines(iLoop).Split(CChar(","))(2).Split(CChar("="))(1)
                strKeyToken = allLines(iLoop).Split(CChar(","))(3).Split(CChar("="))(1)
                strScheme = ""
                ' Any following lines that contain "SCHEME:" are this entry's references; they are
                ' joined with CrLf into the fifth column.
                If iLoop + 1 < allLines.Length AndAlso allLines(iLoop + 1).IndexOf("SCHEME:") <> -1 Then
                    strScheme = allLines(iLoop + 1)
                    iSchemeLines = 2
                    If iLoop + iSchemeLines < allLines.Length Then
                        ' For example, an entry at index 1 with scheme lines at 2 and 3 exits at 4
                        ' with iSchemeLines = 3. iLoop then moves to 4, the next entry.
                        Do While allLines(iLoop + iSchemeLines).IndexOf("SCHEME:") <> -1
                            strScheme = strScheme & ControlChars.CrLf & allLines(iLoop + iSchemeLines)
                            iSchemeLines = iSchemeLines + 1
                            If iLoop + iSchemeLines >= allLines.Length Then
                                Exit Do
                            End If
                        Loop
                    End If
                    iLoop = iLoop + iSchemeLines
                Else
                    iLoop = iLoop + 1
                End If
                linesSplit = New String() {strName, strVers, strCult, strKeyToken, strScheme}
                fg_GAC.AddItem(linesSplit)
            Loop
        Catch ex As Exception
            ' The cursor is reset before the blocking message box so the dialog is not shown with
            ' a wait cursor; Finally resets it again afterwards.
            Cursor.Current = Cursors.Default
            MessageBox.Show(ex.Message, ex.Source & ControlChars.CrLf & "Last Action:" & ActionString, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns String.Empty when the dialog is cancelled; the load handler uses that value to mean
    ''' "do nothing".
    ''' </summary>
    Private Function OpenFileDlg() As String
        m_OpenFileDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        m_OpenFileDlg.Filter = "Excel files (*.xls)|*.xls"
        m_OpenFileDlg.FilterIndex = 0

        Dim DlgRes As System.Windows.Forms.DialogResult
        DlgRes = m_OpenFileDlg.ShowDialog()

        If DlgRes = Windows.Forms.DialogResult.OK Then
            Return m_OpenFileDlg.FileName
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Proposes MaintenanceInfo.xls in the user's documents folder and returns String.Empty on
    ''' cancel.
    ''' </summary>
    Private Function SaveFileDlg() As String
        Me.m_SaveFileDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Me.m_SaveFileDlg.Filter = "Excel files (*.xls)|*.xls"
        Me.m_SaveFileDlg.FilterIndex = 0
        Me.m_SaveFileDlg.DefaultExt = "xls"
        Me.m_SaveFileDlg.FileName = "MaintenanceInfo.xls"

        Dim DlgRes As System.Windows.Forms.DialogResult
        DlgRes = m_SaveFileDlg.ShowDialog()

        If DlgRes = Windows.Forms.DialogResult.OK Then
            Return m_SaveFileDlg.FileName
        Else
            Return String.Empty
        End If


    End Function


    ''' <summary>
    ''' Cancels every close that does not come from ExternalCloseRequest, including the title-bar
    ''' button, and tells the user why.
    ''' </summary>
    Private Sub CMaintenanceWnd_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not m_ExternalCloseTrigger Then
            MessageBox.Show("This window can only be closed via DTM Service menu", "Closing denied", MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Also called directly from Init, so it must not depend on sender or e.
    ''' </summary>
    Private Sub btnAutoSizeRows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoSizeRows.Click
        Me.fg1.AutoSizeRows()
        Me.fg1.AutoSizeCols()
        Me.fg_References.AutoSizeRows()
        Me.fg_References.AutoSizeCols()
        Me.fg_GAC.AutoSizeRows()
        Me.fg_GAC.AutoSizeCols()
        Me.fg_OtherInfos.AutoSizeRows()
        Me.fg_OtherInfos.AutoSizeCols()
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ' Row 0 is the fixed header, so the log is cleared only when data rows exist, and the
        ' header is kept.
        If fg1.Rows.Count > 1 Then
            fg1.Rows.RemoveRange(1, fg1.Rows.Count - 1)
        End If
    End Sub

    Private Sub btnLoadFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadFile.Click
        Dim FileName As String = OpenFileDlg()
        If FileName <> String.Empty Then
            btnClear_Click(Me, New System.EventArgs)
            ' IncludeFixedCells reads the header row from the sheet as well, matching what the
            ' save handler writes.
            fg1.LoadExcel(FileName, COMM_LOG_SHEET, FileFlags.IncludeFixedCells)
            fg_References.LoadExcel(FileName, REFERENCES_SHEET, FileFlags.IncludeFixedCells)
            fg_GAC.LoadExcel(FileName, GAC_SHEET, FileFlags.IncludeFixedCells)
            fg_OtherInfos.LoadExcel(FileName, OTHERINFOS_SHEET, FileFlags.IncludeFixedCells)
        End If
    End Sub

    Private Sub btnSaveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveFile.Click
        Dim FileName As String = SaveFileDlg()
        If FileName <> String.Empty Then
            ' All four grids are written to the same file, each to its own named sheet.
            fg1.SaveExcel(FileName, COMM_LOG_SHEET, FileFlags.IncludeFixedCells)
            fg_References.SaveExcel(FileName, REFERENCES_SHEET, FileFlags.IncludeFixedCells)
            fg_GAC.SaveExcel(FileName, GAC_SHEET, FileFlags.IncludeFixedCells)
            fg_OtherInfos.SaveExcel(FileName, OTHERINFOS_SHEET, FileFlags.IncludeFixedCells)
        End If
    End Sub

    ''' <summary>
    ''' The GAC list is built only on request, because it starts an external process and can take a
    ''' while.
    ''' </summary>
    Private Sub btnGetGACInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetGACInfo.Click
        GetGACList()
    End Sub
End Class
End Namespace
