Partial Class StatusPanel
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
    Friend WithEvents TagTree As System.Windows.Forms.TreeView
    Friend WithEvents DetailsLabel As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TagTree = New System.Windows.Forms.TreeView
        Me.DetailsLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'TagTree
        '
        Me.TagTree.BackColor = System.Drawing.Color.LightBlue
        Me.TagTree.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TagTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TagTree.HideSelection = False
        Me.TagTree.Location = New System.Drawing.Point(0, 0)
        Me.TagTree.Name = "tvwTags"
        Me.TagTree.Size = New System.Drawing.Size(384, 358)
        Me.TagTree.TabIndex = 0
        '
        'DetailsLabel
        '
        Me.DetailsLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DetailsLabel.ForeColor = System.Drawing.Color.White
        Me.DetailsLabel.Location = New System.Drawing.Point(0, 358)
        Me.DetailsLabel.Name = "lblDetails"
        Me.DetailsLabel.Size = New System.Drawing.Size(384, 48)
        Me.DetailsLabel.TabIndex = 1
        '
        'StatusPanel
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(384, 406)
        Me.Controls.Add(Me.TagTree)
        Me.Controls.Add(Me.DetailsLabel)
        Me.Name = "StatusPanel"
        Me.Text = "Map Browser"
        Me.ResumeLayout(False)

    End Sub

End Class
