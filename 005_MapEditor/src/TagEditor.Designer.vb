Partial Class TagEditor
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
    Friend WithEvents TagPanel As System.Windows.Forms.Panel
    Friend WithEvents TagView As blueGuerilla.VisualTag
    Friend WithEvents SaveButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TagPanel = New System.Windows.Forms.Panel
        Me.TagView = New blueGuerilla.VisualTag
        Me.SaveButton = New System.Windows.Forms.Button
        Me.TagPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TagPanel
        '
        Me.TagPanel.AutoScroll = True
        Me.TagPanel.Controls.Add(Me.TagView)
        Me.TagPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TagPanel.Location = New System.Drawing.Point(0, 0)
        Me.TagPanel.Name = "pnlTag"
        Me.TagPanel.Size = New System.Drawing.Size(576, 426)
        Me.TagPanel.TabIndex = 0
        '
        'TagView
        '
        Me.TagView.Location = New System.Drawing.Point(0, 0)
        Me.TagView.Name = "vtgTag"
        Me.TagView.Size = New System.Drawing.Size(552, 120)
        Me.TagView.TabIndex = 0
        '
        'SaveButton
        '
        Me.SaveButton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SaveButton.Location = New System.Drawing.Point(0, 426)
        Me.SaveButton.Name = "btnSave"
        Me.SaveButton.Size = New System.Drawing.Size(576, 24)
        Me.SaveButton.TabIndex = 1
        Me.SaveButton.Text = "Save"
        '
        'TagEditor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.LightBlue
        Me.ClientSize = New System.Drawing.Size(576, 450)
        Me.Controls.Add(Me.TagPanel)
        Me.Controls.Add(Me.SaveButton)
        Me.Name = "TagEditor"
        Me.Text = "Tag Editor"
        Me.TagPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
