Partial Class BitmapEditorForm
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
    Friend WithEvents MainNavigation As TD.Eyefinder.NavigationBar
    Friend WithEvents LuminosityPane As TD.Eyefinder.NavigationPane
    Friend WithEvents LuminosityLink As System.Windows.Forms.LinkLabel
    Friend WithEvents LuminosityTrack As System.Windows.Forms.TrackBar

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BitmapEditorForm))
        Me.MainNavigation = New TD.Eyefinder.NavigationBar()
        Me.LuminosityPane = New TD.Eyefinder.NavigationPane()
        Me.LuminosityLink = New System.Windows.Forms.LinkLabel()
        Me.LuminosityTrack = New System.Windows.Forms.TrackBar()
        Me.MainNavigation.SuspendLayout()
        Me.LuminosityPane.SuspendLayout()
        CType(Me.LuminosityTrack, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainNavigation
        '
        Me.MainNavigation.BackColor = System.Drawing.Color.LightBlue
        Me.MainNavigation.Controls.Add(Me.LuminosityPane)
        Me.MainNavigation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainNavigation.HeaderFont = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.MainNavigation.Location = New System.Drawing.Point(0, 0)
        Me.MainNavigation.Name = "navMain"
        Me.MainNavigation.PaneFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.MainNavigation.SelectedPane = Me.LuminosityPane
        Me.MainNavigation.Size = New System.Drawing.Size(208, 246)
        Me.MainNavigation.TabIndex = 4
        '
        'LuminosityPane
        '
        Me.LuminosityPane.BackColor = System.Drawing.Color.Transparent
        Me.LuminosityPane.Controls.Add(Me.LuminosityLink)
        Me.LuminosityPane.Controls.Add(Me.LuminosityTrack)
        Me.LuminosityPane.Location = New System.Drawing.Point(1, 26)
        Me.LuminosityPane.Name = "panLuminosity"
        Me.LuminosityPane.Size = New System.Drawing.Size(206, 189)
        Me.LuminosityPane.TabIndex = 0
        Me.LuminosityPane.Text = "Luminosity (A8)"
        '
        'LuminosityLink
        '
        Me.LuminosityLink.ActiveLinkColor = System.Drawing.Color.Crimson
        Me.LuminosityLink.BackColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.LuminosityLink.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LuminosityLink.DisabledLinkColor = System.Drawing.Color.Crimson
        Me.LuminosityLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LuminosityLink.LinkColor = System.Drawing.Color.Crimson
        Me.LuminosityLink.Location = New System.Drawing.Point(64, 8)
        Me.LuminosityLink.Name = "lnkLuminosity"
        Me.LuminosityLink.Size = New System.Drawing.Size(136, 176)
        Me.LuminosityLink.TabIndex = 1
        Me.LuminosityLink.TabStop = True
        Me.LuminosityLink.Text = "Click here to save."
        Me.LuminosityLink.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.LuminosityLink.VisitedLinkColor = System.Drawing.Color.Crimson
        '
        'LuminosityTrack
        '
        Me.LuminosityTrack.BackColor = System.Drawing.Color.LightBlue
        Me.LuminosityTrack.Location = New System.Drawing.Point(8, 8)
        Me.LuminosityTrack.Maximum = 255
        Me.LuminosityTrack.Name = "sldLuminosity"
        Me.LuminosityTrack.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.LuminosityTrack.Size = New System.Drawing.Size(45, 176)
        Me.LuminosityTrack.TabIndex = 0
        Me.LuminosityTrack.TickFrequency = 16
        Me.LuminosityTrack.Value = 127
        '
        'BitmapEditorForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(208, 246)
        Me.Controls.Add(Me.MainNavigation)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "BitmapEditor"
        Me.Text = "Bitmap Editor"
        Me.MainNavigation.ResumeLayout(False)
        Me.LuminosityPane.ResumeLayout(False)
        CType(Me.LuminosityTrack, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
