Partial Public Class ListForm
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
    Friend WithEvents ListTree As System.Windows.Forms.TreeView
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ListTree = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'ListTree
        '
        Me.ListTree.BackColor = System.Drawing.Color.LightBlue
        Me.ListTree.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListTree.Location = New System.Drawing.Point(0, 0)
        Me.ListTree.Name = "lstList"
        Me.ListTree.Size = New System.Drawing.Size(584, 342)
        Me.ListTree.TabIndex = 0
        '
        'ListForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(584, 342)
        Me.Controls.Add(Me.ListTree)
        Me.Name = "List"
        Me.Text = "List"
        Me.ResumeLayout(False)

    End Sub

End Class
