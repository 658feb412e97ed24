Partial Public Class VisualHexBox
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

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

    Friend WithEvents rtbHex As System.Windows.Forms.RichTextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.rtbHex = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'rtbHex
        '
        Me.rtbHex.BackColor = System.Drawing.Color.PowderBlue
        Me.rtbHex.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.rtbHex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbHex.Font = New System.Drawing.Font("Courier New", 12.0!)
        Me.rtbHex.Location = New System.Drawing.Point(0, 0)
        Me.rtbHex.Name = "rtbHex"
        Me.rtbHex.Size = New System.Drawing.Size(352, 230)
        Me.rtbHex.TabIndex = 0
        Me.rtbHex.Text = "Something should go here."
        '
        'VisualHexBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(352, 230)
        Me.Controls.Add(Me.rtbHex)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "VisualHexBox"
        Me.Text = "Metadata"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
