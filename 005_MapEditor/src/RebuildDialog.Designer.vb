Partial Class RebuildDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblFilename As System.Windows.Forms.Label
    Friend WithEvents btnStart As System.Windows.Forms.Button

    ' Dialogs
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog

    ' Navigation items
    Friend WithEvents navRebuild As TD.Eyefinder.NavigationBar
    Friend WithEvents panBuild As TD.Eyefinder.NavigationPane
    Friend WithEvents lblScenario As System.Windows.Forms.Label
    Friend WithEvents lblGlobals As System.Windows.Forms.Label
    Friend WithEvents lblSoul As System.Windows.Forms.Label
    Friend WithEvents chkDiagnosticMode As System.Windows.Forms.CheckBox
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.navRebuild = New TD.Eyefinder.NavigationBar
        Me.panBuild = New TD.Eyefinder.NavigationPane
        Me.lblFilename = New System.Windows.Forms.Label
        Me.btnStart = New System.Windows.Forms.Button
        Me.chkDiagnosticMode = New System.Windows.Forms.CheckBox
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.lblSoul = New System.Windows.Forms.Label
        Me.lblGlobals = New System.Windows.Forms.Label
        Me.lblScenario = New System.Windows.Forms.Label
        Me.navRebuild.SuspendLayout()
        Me.panBuild.SuspendLayout()
        Me.SuspendLayout()
        '
        'navRebuild
        '
        Me.navRebuild.BackColor = System.Drawing.Color.LightBlue
        Me.navRebuild.Controls.Add(Me.panBuild)
        Me.navRebuild.Dock = System.Windows.Forms.DockStyle.Fill
        Me.navRebuild.HeaderFont = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.navRebuild.Location = New System.Drawing.Point(0, 0)
        Me.navRebuild.Name = "navRebuild"
        Me.navRebuild.PaneFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.navRebuild.SelectedPane = Me.panBuild
        Me.navRebuild.Size = New System.Drawing.Size(266, 256)
        Me.navRebuild.TabIndex = 4
        '
        'panBuild
        '
        Me.panBuild.Controls.Add(Me.lblFilename)
        Me.panBuild.Controls.Add(Me.btnStart)
        Me.panBuild.Controls.Add(Me.chkDiagnosticMode)
        Me.panBuild.Controls.Add(Me.cmbFormat)
        Me.panBuild.Controls.Add(Me.lblSoul)
        Me.panBuild.Controls.Add(Me.lblGlobals)
        Me.panBuild.Controls.Add(Me.lblScenario)
        Me.panBuild.Location = New System.Drawing.Point(1, 26)
        Me.panBuild.Name = "panBuild"
        Me.panBuild.Size = New System.Drawing.Size(264, 199)
        Me.panBuild.TabIndex = 0
        Me.panBuild.Text = "Rebuild Options"
        '
        'lblFilename
        '
        Me.lblFilename.BackColor = System.Drawing.Color.PaleGreen
        Me.lblFilename.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFilename.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblFilename.Location = New System.Drawing.Point(8, 128)
        Me.lblFilename.Name = "lblFilename"
        Me.lblFilename.Size = New System.Drawing.Size(248, 24)
        Me.lblFilename.TabIndex = 6
        Me.lblFilename.Text = "Select a file to save the built map as."
        Me.lblFilename.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnStart
        '
        Me.btnStart.BackColor = System.Drawing.Color.PaleGreen
        Me.btnStart.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStart.Location = New System.Drawing.Point(136, 160)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(120, 24)
        Me.btnStart.TabIndex = 5
        Me.btnStart.Text = "Start Build"
        '
        'chkDiagnosticMode
        '
        Me.chkDiagnosticMode.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkDiagnosticMode.BackColor = System.Drawing.Color.PaleGreen
        Me.chkDiagnosticMode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkDiagnosticMode.Location = New System.Drawing.Point(8, 160)
        Me.chkDiagnosticMode.Name = "chkDiagnosticMode"
        Me.chkDiagnosticMode.Size = New System.Drawing.Size(120, 24)
        Me.chkDiagnosticMode.TabIndex = 4
        Me.chkDiagnosticMode.Text = "Diagnostic Mode"
        Me.chkDiagnosticMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbFormat
        '
        Me.cmbFormat.BackColor = System.Drawing.Color.LightSeaGreen
        Me.cmbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormat.Location = New System.Drawing.Point(8, 96)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(248, 21)
        Me.cmbFormat.TabIndex = 3
        '
        'lblSoul
        '
        Me.lblSoul.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSoul.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblSoul.Location = New System.Drawing.Point(8, 56)
        Me.lblSoul.Name = "lblSoul"
        Me.lblSoul.Size = New System.Drawing.Size(248, 16)
        Me.lblSoul.TabIndex = 2
        Me.lblSoul.Text = "Select a Widget Collection File"
        Me.lblSoul.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGlobals
        '
        Me.lblGlobals.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGlobals.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblGlobals.Location = New System.Drawing.Point(8, 32)
        Me.lblGlobals.Name = "lblGlobals"
        Me.lblGlobals.Size = New System.Drawing.Size(248, 16)
        Me.lblGlobals.TabIndex = 1
        Me.lblGlobals.Text = "Select a Globals File"
        Me.lblGlobals.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblScenario
        '
        Me.lblScenario.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblScenario.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblScenario.Location = New System.Drawing.Point(8, 8)
        Me.lblScenario.Name = "lblScenario"
        Me.lblScenario.Size = New System.Drawing.Size(248, 16)
        Me.lblScenario.TabIndex = 0
        Me.lblScenario.Text = "Select a Scenario File"
        Me.lblScenario.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'RebuildDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.LightBlue
        Me.ClientSize = New System.Drawing.Size(266, 256)
        Me.Controls.Add(Me.navRebuild)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "RebuildDialog"
        Me.Text = "Rebuild a Halo Map"
        Me.navRebuild.ResumeLayout(False)
        Me.panBuild.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
