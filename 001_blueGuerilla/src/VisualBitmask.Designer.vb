Partial Public Class VisualBitmask
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'UserControl 1 overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents oToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents grpBitmask As System.Windows.Forms.GroupBox
    Private components As System.ComponentModel.IContainer

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.grpBitmask = New System.Windows.Forms.GroupBox
        Me.oToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'grpBitmask
        '
        Me.grpBitmask.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpBitmask.Location = New System.Drawing.Point(0, 0)
        Me.grpBitmask.Name = "grpBitmask"
        Me.grpBitmask.Size = New System.Drawing.Size(512, 40)
        Me.grpBitmask.TabIndex = 0
        Me.grpBitmask.TabStop = False
        Me.grpBitmask.Text = "Text should go here..."
        '
        'VisualBitmask
        '
        Me.BackColor = System.Drawing.Color.LightBlue
        Me.Controls.Add(Me.grpBitmask)
        Me.Name = "VisualBitmask"
        Me.Size = New System.Drawing.Size(512, 40)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
