Partial Class BitmapPreviewForm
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
    Friend WithEvents PreviewBox As System.Windows.Forms.PictureBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PreviewBox = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'PreviewBox
        '
        Me.PreviewBox.Location = New System.Drawing.Point(0, 0)
        Me.PreviewBox.Name = "picPreview"
        Me.PreviewBox.Size = New System.Drawing.Size(512, 512)
        Me.PreviewBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PreviewBox.TabIndex = 0
        Me.PreviewBox.TabStop = False
        '
        'BitmapPreviewForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(506, 480)
        Me.Controls.Add(Me.PreviewBox)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "BitmapPreview"
        Me.Text = "Bitmap Preview"
        Me.ResumeLayout(False)

    End Sub

End Class
