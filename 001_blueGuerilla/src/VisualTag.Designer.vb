Partial Class VisualTag
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents vrxMain As VisualReflexive

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.vrxMain = New blueGuerilla.VisualReflexive()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlMain.Controls.Add(Me.vrxMain)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(552, 120)
        Me.pnlMain.TabIndex = 0
        '
        'vrxMain
        '
        Me.vrxMain.BackColor = System.Drawing.Color.LightBlue
        Me.vrxMain.Location = New System.Drawing.Point(-1, -1)
        Me.vrxMain.Name = "vrxMain"
        Me.vrxMain.Size = New System.Drawing.Size(552, 121)
        Me.vrxMain.TabIndex = 0
        '
        'VisualTag
        '
        Me.BackColor = System.Drawing.Color.LightBlue
        Me.Controls.Add(Me.pnlMain)
        Me.Name = "VisualTag"
        Me.Size = New System.Drawing.Size(552, 120)
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
