Partial Public Class frmDtmConfig
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents colAssembly As System.Windows.Forms.ColumnHeader
	Friend WithEvents colClass As System.Windows.Forms.ColumnHeader
	Friend WithEvents colProgId As System.Windows.Forms.ColumnHeader
	Friend WithEvents colWrapper As System.Windows.Forms.ColumnHeader
	Friend WithEvents cmdEnableWrapper As System.Windows.Forms.Button
	Friend WithEvents cmdDisableWrapper As System.Windows.Forms.Button
	Friend WithEvents chkVerbose As System.Windows.Forms.CheckBox
	Friend WithEvents lstActiveX As System.Windows.Forms.ListView
	Friend WithEvents lblActiveXList As System.Windows.Forms.Label
	Friend WithEvents colVersion As System.Windows.Forms.ColumnHeader
	Friend WithEvents colPublicKeyToken As System.Windows.Forms.ColumnHeader
	Friend WithEvents colClassId As System.Windows.Forms.ColumnHeader
	Friend WithEvents lblNoItemsFound As System.Windows.Forms.Label
	Friend WithEvents txtInformation As System.Windows.Forms.TextBox
	Friend WithEvents pbxIcon As System.Windows.Forms.PictureBox
	Friend WithEvents lblStatus As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDtmConfig))
		Me.lblActiveXList = New System.Windows.Forms.Label
		Me.lstActiveX = New System.Windows.Forms.ListView
		Me.colProgId = New System.Windows.Forms.ColumnHeader
		Me.colWrapper = New System.Windows.Forms.ColumnHeader
		Me.colAssembly = New System.Windows.Forms.ColumnHeader
		Me.colVersion = New System.Windows.Forms.ColumnHeader
		Me.colPublicKeyToken = New System.Windows.Forms.ColumnHeader
		Me.colClass = New System.Windows.Forms.ColumnHeader
		Me.colClassId = New System.Windows.Forms.ColumnHeader
		Me.cmdEnableWrapper = New System.Windows.Forms.Button
		Me.cmdDisableWrapper = New System.Windows.Forms.Button
		Me.chkVerbose = New System.Windows.Forms.CheckBox
		Me.lblNoItemsFound = New System.Windows.Forms.Label
		Me.txtInformation = New System.Windows.Forms.TextBox
		Me.pbxIcon = New System.Windows.Forms.PictureBox
		Me.lblStatus = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'lblActiveXList
		'
		Me.lblActiveXList.Location = New System.Drawing.Point(8, 120)
		Me.lblActiveXList.Name = "lblActiveXList"
		Me.lblActiveXList.Size = New System.Drawing.Size(312, 16)
		Me.lblActiveXList.TabIndex = 6
		Me.lblActiveXList.Text = "Found FDT ActiveX Controls based on .NET technology:"
		'
		'lstActiveX
		'
		Me.lstActiveX.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lstActiveX.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colProgId, Me.colWrapper, Me.colAssembly, Me.colVersion, Me.colPublicKeyToken, Me.colClass, Me.colClassId})
		Me.lstActiveX.FullRowSelect = True
		Me.lstActiveX.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
		Me.lstActiveX.HideSelection = False
		Me.lstActiveX.Location = New System.Drawing.Point(8, 136)
		Me.lstActiveX.Name = "lstActiveX"
		Me.lstActiveX.Size = New System.Drawing.Size(560, 136)
		Me.lstActiveX.TabIndex = 0
		Me.lstActiveX.View = System.Windows.Forms.View.Details
		'
		'colProgId
		'
		Me.colProgId.Text = "ProgId"
		Me.colProgId.Width = 220
		'
		'colWrapper
		'
		Me.colWrapper.Text = "Wrapper State"
		Me.colWrapper.Width = 100
		'
		'colAssembly
		'
		Me.colAssembly.Text = "Assembly"
		Me.colAssembly.Width = 140
		'
		'colVersion
		'
		Me.colVersion.Text = "Version"
		Me.colVersion.Width = 80
		'
		'colPublicKeyToken
		'
		Me.colPublicKeyToken.Text = "Public Key Token"
		Me.colPublicKeyToken.Width = 120
		'
		'colClass
		'
		Me.colClass.Text = "Class Name"
		Me.colClass.Width = 220
		'
		'colClassId
		'
		Me.colClassId.Text = "ActiveX-ClassId"
		Me.colClassId.Width = 240
		'
		'cmdEnableWrapper
		'
		Me.cmdEnableWrapper.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.cmdEnableWrapper.Location = New System.Drawing.Point(8, 310)
		Me.cmdEnableWrapper.Name = "cmdEnableWrapper"
		Me.cmdEnableWrapper.Size = New System.Drawing.Size(120, 24)
		Me.cmdEnableWrapper.TabIndex = 2
		Me.cmdEnableWrapper.Text = "Enable Wrapper"
		'
		'cmdDisableWrapper
		'
		Me.cmdDisableWrapper.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.cmdDisableWrapper.Location = New System.Drawing.Point(136, 310)
		Me.cmdDisableWrapper.Name = "cmdDisableWrapper"
		Me.cmdDisableWrapper.Size = New System.Drawing.Size(120, 24)
		Me.cmdDisableWrapper.TabIndex = 3
		Me.cmdDisableWrapper.Text = "Disable Wrapper"
		'
		'chkVerbose
		'
		Me.chkVerbose.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
		Me.chkVerbose.Location = New System.Drawing.Point(8, 286)
		Me.chkVerbose.Name = "chkVerbose"
		Me.chkVerbose.Size = New System.Drawing.Size(152, 16)
		Me.chkVerbose.TabIndex = 1
		Me.chkVerbose.Text = "Full Information"
		'
		'lblNoItemsFound
		'
		Me.lblNoItemsFound.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)
		Me.lblNoItemsFound.BackColor = System.Drawing.SystemColors.Window
		Me.lblNoItemsFound.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblNoItemsFound.Location = New System.Drawing.Point(156, 184)
		Me.lblNoItemsFound.Name = "lblNoItemsFound"
		Me.lblNoItemsFound.Size = New System.Drawing.Size(248, 28)
		Me.lblNoItemsFound.TabIndex = 10
		Me.lblNoItemsFound.Text = "-- No ActiveX controls found in current path --"
		Me.lblNoItemsFound.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblNoItemsFound.Visible = False
		'
		'txtInformation
		'
		Me.txtInformation.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right))
		Me.txtInformation.AutoSize = False
		Me.txtInformation.BackColor = System.Drawing.SystemColors.Control
		Me.txtInformation.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtInformation.Cursor = System.Windows.Forms.Cursors.Default
		Me.txtInformation.Location = New System.Drawing.Point(56, 8)
		Me.txtInformation.Multiline = True
		Me.txtInformation.Name = "txtInformation"
		Me.txtInformation.ReadOnly = True
		Me.txtInformation.Size = New System.Drawing.Size(512, 112)
		Me.txtInformation.TabIndex = 5
		Me.txtInformation.TabStop = False
		Me.txtInformation.Text = "This tool can be used to activate the ActiveX wrapper supplied with the DTM. It s" & _
			"earches the DTM installation directory for assemblies that implement DTM user in" & _
			"terfaces (ActiveX controls) that are based on .NET technology." & vbCrLf & vbCrLf & "The ActiveX w" & _
			"rapper is used to ensure compatibility with some FDT frames (e.g. fdtCONTAINER i" & _
			"n protected mode). If you experience problems when working with DTM dialogs this" & _
			" wrapper may help. Select the controls listed below and press ""Enable Wrapper"" i" & _
			"n order to activate the wrapper for the selected controls."
		'
		'pbxIcon
		'
		Me.pbxIcon.Image = CType(resources.GetObject("pbxIcon.Image"), System.Drawing.Image)
		Me.pbxIcon.Location = New System.Drawing.Point(8, 8)
		Me.pbxIcon.Name = "pbxIcon"
		Me.pbxIcon.Size = New System.Drawing.Size(40, 64)
		Me.pbxIcon.TabIndex = 10
		Me.pbxIcon.TabStop = False
		'
		'lblStatus
		'
		Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.lblStatus.Location = New System.Drawing.Point(0, 341)
		Me.lblStatus.Name = "lblStatus"
		Me.lblStatus.Size = New System.Drawing.Size(576, 16)
		Me.lblStatus.TabIndex = 4
		Me.lblStatus.Tag = "{0} assemblies found"
		'
		'frmDtmConfig
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(576, 357)
		Me.Controls.Add(Me.lblStatus)
		Me.Controls.Add(Me.lblActiveXList)
		Me.Controls.Add(Me.lblNoItemsFound)
		Me.Controls.Add(Me.lstActiveX)
		Me.Controls.Add(Me.chkVerbose)
		Me.Controls.Add(Me.cmdDisableWrapper)
		Me.Controls.Add(Me.cmdEnableWrapper)
		Me.Controls.Add(Me.pbxIcon)
		Me.Controls.Add(Me.txtInformation)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.MinimumSize = New System.Drawing.Size(584, 384)
		Me.Name = "frmDtmConfig"
		Me.Text = "DTM Configuration Tool"
		Me.ResumeLayout(False)

	End Sub

End Class
