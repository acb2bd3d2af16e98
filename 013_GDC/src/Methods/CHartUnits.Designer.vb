Namespace Methods
Partial Class CHartUnits

    'Das Formular überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CPressNextToCopy As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents CLoadDefaults As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents CDisplayHART As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents CParam_HartUnits As JALDETO.GUI.Controls.CParameterControl
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CPressNextToCopy = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.CLoadDefaults = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.CDisplayHART = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.CParam_HartUnits = New JALDETO.GUI.Controls.CParameterControl
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CJaldetoProgressBar1
        '
        Me.CJaldetoProgressBar1.Location = New System.Drawing.Point(0, 294)
        Me.CJaldetoProgressBar1.Size = New System.Drawing.Size(624, 50)
        Me.CJaldetoProgressBar1.Steps = 2
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.CPressNextToCopy)
        Me.Panel1.Controls.Add(Me.CLoadDefaults)
        Me.Panel1.Controls.Add(Me.CDisplayHART)
        Me.Panel1.Controls.Add(Me.CParam_HartUnits)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 35)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(624, 259)
        Me.Panel1.TabIndex = 9
        '
        'CPressNextToCopy
        '
        Me.CPressNextToCopy.Caption = "CPressNextToCopy"
        Me.CPressNextToCopy.Location = New System.Drawing.Point(32, 184)
        Me.CPressNextToCopy.Name = "CPressNextToCopy"
        Me.CPressNextToCopy.Size = New System.Drawing.Size(464, 40)
        Me.CPressNextToCopy.TabIndex = 13
        Me.CPressNextToCopy.TranslatorKey = "MSG_PressNextToStartCopy"
        '
        'CLoadDefaults
        '
        Me.CLoadDefaults.Caption = "CLoadDefaults"
        Me.CLoadDefaults.Location = New System.Drawing.Point(32, 64)
        Me.CLoadDefaults.Name = "CLoadDefaults"
        Me.CLoadDefaults.Size = New System.Drawing.Size(464, 24)
        Me.CLoadDefaults.TabIndex = 12
        Me.CLoadDefaults.TranslatorKey = "TXT_LoadDefaults"
        '
        'CDisplayHART
        '
        Me.CDisplayHART.Caption = "CDisplayHART"
        Me.CDisplayHART.Location = New System.Drawing.Point(32, 40)
        Me.CDisplayHART.Name = "CDisplayHART"
        Me.CDisplayHART.Size = New System.Drawing.Size(464, 24)
        Me.CDisplayHART.TabIndex = 11
        Me.CDisplayHART.TranslatorKey = "TXT_DisplayHART"
        '
        'CParam_HartUnits
        '
        Me.CParam_HartUnits.Caption = "HART Units"
        Me.CParam_HartUnits.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.Value
        Me.CParam_HartUnits.Conversion = 1
        Me.CParam_HartUnits.Edit = ""
        Me.CParam_HartUnits.Location = New System.Drawing.Point(32, 120)
        Me.CParam_HartUnits.Name = "CParam_HartUnits"
        Me.CParam_HartUnits.Size = New System.Drawing.Size(464, 24)
        Me.CParam_HartUnits.Splitter1Pos = 20
        Me.CParam_HartUnits.Splitter2Pos = 40
        Me.CParam_HartUnits.StringLength = 256
        Me.CParam_HartUnits.TabIndex = 10
        Me.CParam_HartUnits.Unit = "Unit"
        '
        'CHartUnits
        '
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(624, 263)
        Me.Caption = "Adaptation of the HART units"
        Me.Controls.Add(Me.Panel1)
        Me.Name = "CHartUnits"
        Me.ShowErrorDlg = False
        Me.Size = New System.Drawing.Size(624, 344)
        Me.Steps = 2
        Me.TranslatorKey = "CAP_AdaptHartUnits"
        Me.Controls.SetChildIndex(Me.CJaldetoProgressBar1, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
