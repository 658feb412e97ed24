Partial Class AboutForm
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
    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents LeadLabel As System.Windows.Forms.Label
    Friend WithEvents CoProgrammersLabel As System.Windows.Forms.Label
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents ThanksLabel As System.Windows.Forms.Label
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents ControlsLabel As System.Windows.Forms.Label
    Friend WithEvents FastIconLink As System.Windows.Forms.LinkLabel
    Friend WithEvents FastIconLabel As System.Windows.Forms.Label
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AboutForm))
        Me.TopPanel = New System.Windows.Forms.Panel
        Me.VersionLabel = New System.Windows.Forms.Label
        Me.ThanksLabel = New System.Windows.Forms.Label
        Me.CoProgrammersLabel = New System.Windows.Forms.Label
        Me.LeadLabel = New System.Windows.Forms.Label
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox
        Me.BottomPanel = New System.Windows.Forms.Panel
        Me.FastIconLabel = New System.Windows.Forms.Label
        Me.FastIconLink = New System.Windows.Forms.LinkLabel
        Me.ControlsLabel = New System.Windows.Forms.Label
        Me.TopPanel.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopPanel
        '
        Me.TopPanel.BackColor = System.Drawing.Color.LightBlue
        Me.TopPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TopPanel.Controls.Add(Me.VersionLabel)
        Me.TopPanel.Controls.Add(Me.ThanksLabel)
        Me.TopPanel.Controls.Add(Me.CoProgrammersLabel)
        Me.TopPanel.Controls.Add(Me.LeadLabel)
        Me.TopPanel.Controls.Add(Me.DescriptionLabel)
        Me.TopPanel.Controls.Add(Me.TitleLabel)
        Me.TopPanel.Controls.Add(Me.LogoPictureBox)
        Me.TopPanel.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold)
        Me.TopPanel.Location = New System.Drawing.Point(8, 8)
        Me.TopPanel.Name = "Panel1"
        Me.TopPanel.Size = New System.Drawing.Size(280, 272)
        Me.TopPanel.TabIndex = 0
        '
        'VersionLabel
        '
        Me.VersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.VersionLabel.Font = New System.Drawing.Font("Verdana", 8.5!, System.Drawing.FontStyle.Bold)
        Me.VersionLabel.Location = New System.Drawing.Point(8, 56)
        Me.VersionLabel.Name = "Label1"
        Me.VersionLabel.Size = New System.Drawing.Size(264, 16)
        Me.VersionLabel.TabIndex = 5
        Me.VersionLabel.Text = "Version 2.0.0"
        Me.VersionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ThanksLabel
        '
        Me.ThanksLabel.BackColor = System.Drawing.Color.Transparent
        Me.ThanksLabel.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.ThanksLabel.Location = New System.Drawing.Point(8, 192)
        Me.ThanksLabel.Name = "lblThx"
        Me.ThanksLabel.Size = New System.Drawing.Size(264, 72)
        Me.ThanksLabel.TabIndex = 4
        Me.ThanksLabel.Text = "This program would not be possible without the following individuals' work: River" & _
        "Stone, QuietPine, bluekettle, and Everyone in The Example Team. I also must thank nig" & _
        "htowl and the rest of the Sample crew."
        Me.ThanksLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CoProgrammersLabel
        '
        Me.CoProgrammersLabel.BackColor = System.Drawing.Color.Transparent
        Me.CoProgrammersLabel.Font = New System.Drawing.Font("Verdana", 10.0!)
        Me.CoProgrammersLabel.Location = New System.Drawing.Point(8, 160)
        Me.CoProgrammersLabel.Name = "lblCoProgrammers"
        Me.CoProgrammersLabel.Size = New System.Drawing.Size(264, 32)
        Me.CoProgrammersLabel.TabIndex = 3
        Me.CoProgrammersLabel.Text = "Co-Programmers: DevOne, DevTwo, DevThree, DevFour"
        Me.CoProgrammersLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LeadLabel
        '
        Me.LeadLabel.BackColor = System.Drawing.Color.Transparent
        Me.LeadLabel.Font = New System.Drawing.Font("Verdana", 12.0!)
        Me.LeadLabel.Location = New System.Drawing.Point(8, 136)
        Me.LeadLabel.Name = "lblLead"
        Me.LeadLabel.Size = New System.Drawing.Size(264, 24)
        Me.LeadLabel.TabIndex = 2
        Me.LeadLabel.Text = "Project Lead: Jane Doe"
        Me.LeadLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.DescriptionLabel.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.DescriptionLabel.Location = New System.Drawing.Point(8, 72)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(264, 64)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = "Halo 2 kicks ass, but so does Halo 1. It seems like everyone's forgotten that since" & _
        " the release of Halo 2. Well there's my release-ly rant, so enjoy. And also, don't" & _
        " bitch about what you don't know exists."
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TitleLabel
        '
        Me.TitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.TitleLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TitleLabel.Font = New System.Drawing.Font("Verdana", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.ForeColor = System.Drawing.Color.SlateBlue
        Me.TitleLabel.Location = New System.Drawing.Point(8, 8)
        Me.TitleLabel.Name = "lblAdi"
        Me.TitleLabel.Size = New System.Drawing.Size(264, 40)
        Me.TitleLabel.TabIndex = 0
        Me.TitleLabel.Text = "ADI"
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.LogoPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(72, 80)
        Me.LogoPictureBox.Name = "PictureBox1"
        Me.LogoPictureBox.Size = New System.Drawing.Size(136, 128)
        Me.LogoPictureBox.TabIndex = 6
        Me.LogoPictureBox.TabStop = False
        '
        'BottomPanel
        '
        Me.BottomPanel.BackColor = System.Drawing.Color.LightBlue
        Me.BottomPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BottomPanel.Controls.Add(Me.FastIconLabel)
        Me.BottomPanel.Controls.Add(Me.FastIconLink)
        Me.BottomPanel.Controls.Add(Me.ControlsLabel)
        Me.BottomPanel.Location = New System.Drawing.Point(8, 288)
        Me.BottomPanel.Name = "Panel2"
        Me.BottomPanel.Size = New System.Drawing.Size(280, 88)
        Me.BottomPanel.TabIndex = 1
        '
        'FastIconLabel
        '
        Me.FastIconLabel.Location = New System.Drawing.Point(8, 48)
        Me.FastIconLabel.Name = "lblFastIcon"
        Me.FastIconLabel.Size = New System.Drawing.Size(264, 16)
        Me.FastIconLabel.TabIndex = 2
        Me.FastIconLabel.Text = "Icons by FastIcon.com"
        Me.FastIconLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FastIconLink
        '
        Me.FastIconLink.Location = New System.Drawing.Point(8, 64)
        Me.FastIconLink.Name = "lnkFastIcon"
        Me.FastIconLink.Size = New System.Drawing.Size(264, 16)
        Me.FastIconLink.TabIndex = 1
        Me.FastIconLink.TabStop = True
        Me.FastIconLink.Text = "http://www.fasticon.com/"
        Me.FastIconLink.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ControlsLabel
        '
        Me.ControlsLabel.Location = New System.Drawing.Point(8, 8)
        Me.ControlsLabel.Name = "lblControls"
        Me.ControlsLabel.Size = New System.Drawing.Size(264, 32)
        Me.ControlsLabel.TabIndex = 0
        Me.ControlsLabel.Text = "Uses Eyefinder Copyright (c) 2004 by Sam Carter, http://www.components.example/net/"
        Me.ControlsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'About
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(295, 384)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.TopPanel)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "About"
        Me.Text = "About ADI"
        Me.TopPanel.ResumeLayout(False)
        Me.BottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
