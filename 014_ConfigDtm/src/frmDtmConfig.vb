' Finds .NET DTM controls in DLLs and switches each control's COM in-process server between
' CPPWrapper.ocx and mscoree.dll in the registry. ScanAssemblies loads every DLL in the scan
' directories and keeps exported types that pass IsValidDtmActiveX and declare both a ProgId and a
' Guid; it lists each one with its assembly details and current wrapper state. Enabling writes the
' wrapper path into HKCR\CLSID\{guid}\InprocServer32 and hides the version-numbered subkeys behind
' a leading underscore. Disabling restores mscoree.dll and the subkey names. The WrapperState
' column of the list decides which buttons are enabled. Command-line switches can pick the
' directory and run an unattended enable-all or disable-all pass.
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Public Class frmDtmConfig

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

	''' <summary>
	''' Used both to build the wrapper's install path and as a case-insensitive suffix test on the
	''' InprocServer32 default value.
	''' </summary>
	Private Const CPPWRAPPER_NAME As String = "CPPWrapper.ocx"
	Private Const CLR_SERVER_NAME As String = "mscoree.dll"
	Private Const WRAPPER_ENABLED As String = "ENABLED"
	Private Const WRAPPER_DISABLED As String = "DISABLED"

	''' <summary>
	''' Column indices of lstActiveX; _ColumnCount (7) is the column total and sizes the subitem
	''' loop in ScanAssemblies.
	''' </summary>
	Private Enum ListColumns
		ControlProgId = 0
		WrapperState
		AssemblyName
		AssemblyVersion
		AssemblyPublicKeyToken
		ControlClass
		ControlGuid

		_ColumnCount
	End Enum

	Private Enum AutoAction
		None
		EnableAll
		DisableAll
	End Enum

	''' <summary>
	''' Defaults in OnLoad to the executable's directory and its parent; a /d switch replaces both
	''' with a single directory.
	''' </summary>
	Private m_ScanDirectories() As String = Nothing
	Private m_AutoAction As AutoAction = AutoAction.None

#Region "Private helper functions"
	''' <summary>
	''' Returns the InprocServer32 key of the class, or Nothing after showing an error when the key
	''' is absent or cannot be opened. The caller must close a returned key. ToString("B") gives the
	''' braced GUID form used under CLSID.
	''' </summary>
	Private Function OpenControlRegKey(ByVal aClassId As Guid, ByVal bWriteAccess As Boolean) As RegistryKey
		Dim regKey As RegistryKey = Nothing

		Try
			regKey = Registry.ClassesRoot.OpenSubKey( _
				"CLSID\" & aClassId.ToString("B") & "\InprocServer32", bWriteAccess)

			If (regKey Is Nothing) Then
				MessageBox.Show( _
					String.Format("Cannot access ActiveX wrapper registration for control {0}: Control is not properly registered.", aClassId.ToString()), _
					Me.Text, _
					MessageBoxButtons.OK, _
					MessageBoxIcon.Error)
			End If
		Catch exc As Exception
			MessageBox.Show( _
				String.Format("Cannot access ActiveX wrapper registration for control {0}: {1}{2}Ensure that you have administration rights.", _
					aClassId.ToString(), _
					exc.Message, _
					System.Environment.NewLine), _
				Me.Text, _
				MessageBoxButtons.OK, _
				MessageBoxIcon.Error)
		End Try

		Return regKey
	End Function

	''' <summary>
	''' True only when the server path ends with CPPWrapper.ocx, ignoring case; an unopenable key
	''' leaves sServer empty and gives False.
	''' </summary>
	Private Function IsWrapperRegistered(ByVal aClassId As Guid) As Boolean
		Dim regKey As RegistryKey

		Dim sServer As String = ""
		regKey = OpenControlRegKey(aClassId, False)
		If (Not regKey Is Nothing) Then
			sServer = regKey.GetValue("").ToString()
			regKey.Close()

		End If
		Return sServer.ToLower().EndsWith(CPPWRAPPER_NAME.ToLower())
	End Function

	''' <summary>
	''' The registry API has no rename, so the values are copied into a newly created key and the
	''' old key is deleted. Returns False when the names match, the old key is absent or the new key
	''' cannot be created.
	''' </summary>
	Private Function RenameRegistrySubKey(ByVal aParentKey As RegistryKey, ByVal aOldSubKeyName As String, ByVal aNewSubKeyName As String) As Boolean
		If (aOldSubKeyName = aNewSubKeyName) Then
			Return False
		End If

		Dim regKey As RegistryKey
		regKey = aParentKey.OpenSubKey(aOldSubKeyName, True)
		If (Not regKey Is Nothing) Then
			Dim vSubKeyValueNames() As String = regKey.GetValueNames()
			' With no values the array is declared with upper bound -1, so it is empty and both
			' loops are skipped.
			Dim vSubKeyValues(vSubKeyValueNames.Length - 1) As Object
			For i As Integer = 0 To vSubKeyValueNames.Length - 1
				vSubKeyValues(i) = regKey.GetValue(vSubKeyValueNames(i))
			Next
			regKey.Close()

			regKey = aParentKey.CreateSubKey(aNewSubKeyName)
			If (Not regKey Is Nothing) Then
				For j As Integer = 0 To vSubKeyValueNames.Length - 1
					regKey.SetValue(vSubKeyValueNames(j), vSubKeyValues(j))
				Next

				regKey.Close()
				aParentKey.DeleteSubKey(aOldSubKeyName)
				Return True
			End If
		End If
		Return False
	End Function

	Private Sub RegisterWrapper(ByVal aClassId As Guid)
		Dim regKey As RegistryKey = OpenControlRegKey(aClassId, True)
		If (Not regKey Is Nothing) Then
			Try
				Dim sInstallPath As String = regKey.GetValue("CodeBase").ToString()
				sInstallPath = sInstallPath.Replace("file:///", "").Replace("/", "\")
				sInstallPath = sInstallPath.Substring(0, sInstallPath.LastIndexOf("\"))
				sInstallPath = Path.Combine(sInstallPath, CPPWRAPPER_NAME)
				If (File.Exists(sInstallPath)) Then
					regKey.SetValue("", sInstallPath)


					Dim asSubKeys() As String = regKey.GetSubKeyNames()
					If (Not asSubKeys Is Nothing) Then
						For Each sSubKey As String In asSubKeys
							If (sSubKey Like "#*.#*.#*.#*") Then
								RenameRegistrySubKey(regKey, sSubKey, "_" & sSubKey)
							End If
						Next
					End If
				Else
					MessageBox.Show( _
						String.Format("Cannot register ActiveX wrapper for control {0}: File {1} is missing.", aClassId.ToString(), CPPWRAPPER_NAME), _
						Me.Text, _
						MessageBoxButtons.OK, _
						MessageBoxIcon.Error)
				End If
			Finally
				regKey.Close()
			End Try
		End If
	End Sub

	Private Sub UnregisterWrapper(ByVal aClassId As Guid)
		Dim regKey As RegistryKey = OpenControlRegKey(aClassId, True)
		If (Not regKey Is Nothing) Then
			Try
				regKey.SetValue("", CLR_SERVER_NAME)

				Dim asSubKeys() As String = regKey.GetSubKeyNames()
				If (Not asSubKeys Is Nothing) Then
					For Each sSubKey As String In asSubKeys
						If (sSubKey Like "_#*.#*.#*.#*") Then
							RenameRegistrySubKey(regKey, sSubKey, sSubKey.Substring(1))
						End If
					Next
				End If
			Finally
				regKey.Close()
			End Try

		End If
	End Sub

	''' <summary>
	''' Bytes {&amp;HB7, &amp;H7A} give "B77A" and an empty array gives "". A Nothing token makes
	''' GetLowerBound throw a NullReferenceException, a SystemException, so the result is also "".
	''' </summary>
	Private Shared Function ByteArrayToHexStr(ByVal anArray As Object) As String
		Dim sHex As String
		Try
			Dim bArray As Byte() = CType(anArray, Byte())
			Dim lo As Integer = bArray.GetLowerBound(0)
			Dim hi As Integer = bArray.GetUpperBound(0)
			Dim strBuilder As New StringBuilder((hi - lo + 1) * 2)
			For i As Integer = lo To hi
				strBuilder.AppendFormat("{0:X2}", bArray(i))
			Next i
			sHex = strBuilder.ToString()
		Catch e As SystemException
			sHex = String.Empty

		End Try
		Return sHex
	End Function

	Private Shared ALLOWED_BASETYPE_NAMESPACES As String() = {"MIDETRA.DTM", "LANTAVIA.DTM"}

	''' <summary>
	''' A type qualifies when it derives from ContainerControl, implements IDtmActiveXControl, and
	''' has some base class between itself and ContainerControl whose namespace lies under one of
	''' the listed prefixes. The added "." means "MIDETRA.DTM.Controls" passes but "MIDETRA.DTM"
	''' itself does not. A type deriving directly from ContainerControl never passes.
	''' </summary>
	Private Function IsValidDtmActiveX(ByVal aType As Type) As Boolean
		If (Not aType.IsSubclassOf(GetType(ContainerControl))) Then
			Return False
		End If
		If (aType.GetInterface(GetType(Jigfdt.Fdt100.IDtmActiveXControl).FullName) Is Nothing) Then
			Return False
		End If

		' Allow only based types in our allowed namespaces...
		Dim baseType As Type = aType.BaseType
		While (Not baseType Is Nothing AndAlso baseType IsNot GetType(ContainerControl) AndAlso baseType IsNot GetType(Object))
			For i As Integer = 0 To ALLOWED_BASETYPE_NAMESPACES.Length - 1
				If (baseType.Namespace.StartsWith(ALLOWED_BASETYPE_NAMESPACES(i) & ".")) Then
					Return True
				End If
			Next
			baseType = baseType.BaseType
		End While
		Return False
	End Function

	''' <summary>
	''' nCount counts loaded .NET assemblies, not controls. Only attributes declared directly on the
	''' type are read (inherit False). An error in one DLL is shown and the scan moves on to the
	''' next file.
	''' </summary>
	Private Sub ScanAssemblies()
		Dim nCount As Integer = 0
		Dim mouseCursor As Cursor = Cursor.Current
		Cursor.Current = Cursors.WaitCursor
		Try
			lblNoItemsFound.Visible = False
			lblStatus.Text = ""
			lstActiveX.Items.Clear()

			For Each sInstallPath As String In m_ScanDirectories
				Dim vFiles() As String = Directory.GetFiles(sInstallPath, "*.dll")
				For Each sDllPath As String In vFiles
					Try
						Dim dllAssembly As Assembly = Nothing
						Try
							dllAssembly = Assembly.LoadFrom(sDllPath)
						Catch e2 As BadImageFormatException
							' Assembly is not .NET-based -- ignore
						End Try

						If (Not dllAssembly Is Nothing) Then
							nCount += 1
							For Each aType As Type In dllAssembly.GetExportedTypes()
								If (IsValidDtmActiveX(aType)) Then
									Dim sProgId As String = Nothing
									Dim sClassId As String = Nothing
									Dim aAttributes() As Object = aType.GetCustomAttributes(False)
									For nAttr As Integer = 0 To aAttributes.Length - 1
										If (TypeOf (aAttributes(nAttr)) Is ProgIdAttribute) Then
											sProgId = (CType(aAttributes(nAttr), ProgIdAttribute)).Value
										ElseIf (TypeOf (aAttributes(nAttr)) Is GuidAttribute) Then
											sClassId = (CType(aAttributes(nAttr), GuidAttribute)).Value
										End If
									Next
									If (Not sClassId Is Nothing AndAlso Not sProgId Is Nothing) Then
										Dim dtmCtl As ListViewItem = lstActiveX.Items.Add(sProgId)
										' Item text is subitem 0, so six empty subitems (1 to 6)
										' are added to make every ListColumns index addressable.
										For nSubItem As Integer = ListColumns.WrapperState To ListColumns._ColumnCount - 1
											dtmCtl.SubItems.Add("")
										Next
										If (Me.IsWrapperRegistered(New Guid(sClassId))) Then
											dtmCtl.SubItems(ListColumns.WrapperState).Text = WRAPPER_ENABLED
										Else
											dtmCtl.SubItems(ListColumns.WrapperState).Text = WRAPPER_DISABLED
										End If
										dtmCtl.SubItems(ListColumns.AssemblyName).Text = dllAssembly.GetName().Name
										dtmCtl.SubItems(ListColumns.AssemblyVersion).Text = dllAssembly.GetName().Version.ToString()
										dtmCtl.SubItems(ListColumns.AssemblyPublicKeyToken).Text = ByteArrayToHexStr(dllAssembly.GetName().GetPublicKeyToken())
										dtmCtl.SubItems(ListColumns.ControlClass).Text = aType.FullName
										dtmCtl.SubItems(ListColumns.ControlGuid).Text = sClassId
									End If
								End If
							Next
						End If
					Catch exc As Exception
						MessageBox.Show( _
							String.Format("Error loading assembly {0}:{1}[{2}] {3}", Path.GetFileName(sDllPath), Environment.NewLine, exc.Source, exc.Message), _
							Me.Text, _
							MessageBoxButtons.OK, _
							MessageBoxIcon.Error)
					Finally
						' lblStatus.Tag holds a format string with {0} for the count. The explicit
						' Refresh repaints the label because the scan runs on the UI thread.
						lblStatus.Text = String.Format(CStr(lblStatus.Tag), nCount) & " ..."
						lblStatus.Refresh()
					End Try
				Next
			Next
		Finally
			' Runs even if a directory cannot be read, so the empty-list label, final count and
			' cursor are always restored.
			If (lstActiveX.Items.Count = 0) Then
				lblNoItemsFound.Visible = True
			End If

			lblStatus.Text = String.Format(CStr(lblStatus.Tag), nCount)
			Cursor.Current = mouseCursor
		End Try
	End Sub

	''' <summary>
	''' An unparsable GUID leaves Guid.Empty, and the item is then skipped without a message. After
	''' any change the state column is re-read from the registry, so it shows the real outcome
	''' rather than the request.
	''' </summary>
	Private Sub EnableDisableWrapper(ByVal aItem As ListViewItem, ByVal bEnable As Boolean)
		Dim classId As Guid = Guid.Empty
		Try
			classId = New Guid(aItem.SubItems(ListColumns.ControlGuid).Text)
		Catch exc As Exception
		End Try

		If (classId.CompareTo(Guid.Empty) <> 0) Then
			Try
				If (bEnable) Then
					Me.RegisterWrapper(classId)
				Else
					Me.UnregisterWrapper(classId)
				End If
			Catch exc As Exception
				MessageBox.Show( _
					String.Format("Error changing ActiveX registration:{0}[{1}] {2}{0}{0}Login as administrator and try again.", Environment.NewLine, exc.Source, exc.Message), _
					Me.Text, _
					MessageBoxButtons.OK, _
					MessageBoxIcon.Error)
			End Try
			With aItem.SubItems(ListColumns.WrapperState)
				If (Me.IsWrapperRegistered(classId)) Then
					.Text = WRAPPER_ENABLED
				Else
					.Text = WRAPPER_DISABLED
				End If
			End With
		End If
	End Sub

#End Region

	Private Sub cmdEnableWrapper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnableWrapper.Click
		For Each item As ListViewItem In lstActiveX.SelectedItems
			Me.EnableDisableWrapper(item, True)
		Next
		' Recomputes button availability from the updated state column.
		Me.lstActiveX_SelectedIndexChanged(sender, e)
	End Sub

	Private Sub cmdDisableWrapper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDisableWrapper.Click
		For Each item As ListViewItem In lstActiveX.SelectedItems
			Me.EnableDisableWrapper(item, False)
		Next
		Me.lstActiveX_SelectedIndexChanged(sender, e)
	End Sub

	Private Sub chkVerbose_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVerbose.CheckedChanged
		' Static keeps the saved widths between calls. Hiding a detail column stores its width and
		' sets it to 0; showing restores it only if it is still 0. ProgId and WrapperState are
		' never hidden.
		Static anColWidths() As Integer
		If (anColWidths Is Nothing) Then
			ReDim anColWidths(lstActiveX.Columns.Count - 1)
		End If

		For Each col As ColumnHeader In lstActiveX.Columns
			Select Case col.Index
				Case ListColumns.ControlClass, ListColumns.ControlGuid, ListColumns.AssemblyVersion, ListColumns.AssemblyName, ListColumns.AssemblyPublicKeyToken
					If (chkVerbose.Checked) Then
						If (col.Width = 0) Then
							col.Width = anColWidths(col.Index)
						End If
					Else
						If (col.Width > 0) Then
							anColWidths(col.Index) = col.Width
							col.Width = 0
						End If
					End If
			End Select
		Next
	End Sub

	Private Sub lstActiveX_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstActiveX.SelectedIndexChanged
		Dim nCountEnabled As Integer = 0
		Dim nCountDisabled As Integer = 0

		For Each item As ListViewItem In lstActiveX.SelectedItems
			With item.SubItems(ListColumns.WrapperState)
				If (.Text = WRAPPER_ENABLED) Then
					nCountEnabled += 1
				Else
					nCountDisabled += 1
				End If
			End With
		Next

		' Enable is available when any selected item is not ENABLED, and Disable when any is; with
		' nothing selected, both are off.
		cmdEnableWrapper.Enabled = (nCountDisabled > 0)
		cmdDisableWrapper.Enabled = (nCountEnabled > 0)
	End Sub

	Private m_bInitialized As Boolean = False
	Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
		' Runs the first scan only on the first activation. Refresh paints the form before the
		' blocking scan starts.
		If (Not m_bInitialized) Then
			m_bInitialized = True
			Me.Refresh()

			Me.ScanAssemblies()
			Me.lstActiveX_SelectedIndexChanged(Me, e)
			For Each listItem As ListViewItem In lstActiveX.Items
				' Selecting every item raises SelectedIndexChanged, which sets the buttons for the
				' full selection.
				listItem.Selected = True
			Next

		End If
	End Sub

	Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
		' F5 rescans and updates the buttons for whatever selection survives the cleared list.
		If (e.KeyCode = Keys.F5) Then
			Me.ScanAssemblies()
			Me.lstActiveX_SelectedIndexChanged(Me, e)
			e.Handled = True
		End If
	End Sub

	Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
		ReDim m_ScanDirectories(1)
		m_ScanDirectories(0) = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
		m_ScanDirectories(1) = Path.GetDirectoryName(m_ScanDirectories(0))
		m_AutoAction = AutoAction.None

		Dim args() As String = Environment.GetCommandLineArgs()
		' Index 0 is the executable path. Switches are matched case-insensitively; a /d without a
		' following argument is ignored. The last /d and the last of /enableall or /disableall
		' win.
		For nIndex As Integer = 1 To args.Length - 1
			Dim arg As String = args(nIndex).ToLower()
			If (arg = "/d" AndAlso (nIndex + 1) < args.Length) Then
				ReDim m_ScanDirectories(0)
				m_ScanDirectories(0) = args(nIndex + 1)
			End If
			If (arg = "/enableall") Then
				m_AutoAction = AutoAction.EnableAll
			ElseIf (arg = "/disableall") Then
				m_AutoAction = AutoAction.DisableAll
			End If
		Next
		' In automatic mode every listed control is switched and the form closes; otherwise the
		' verbose checkbox's current state is applied to the detail columns.
		If (m_AutoAction <> AutoAction.None) Then
			Me.ScanAssemblies()
			For Each listItem As ListViewItem In lstActiveX.Items
				If (m_AutoAction = AutoAction.EnableAll) Then
					Me.EnableDisableWrapper(listItem, True)
				ElseIf (m_AutoAction = AutoAction.DisableAll) Then
					Me.EnableDisableWrapper(listItem, False)
				End If
			Next
			Me.Close()
		Else
			Me.chkVerbose_CheckedChanged(Me, e)
		End If
	End Sub

End Class
