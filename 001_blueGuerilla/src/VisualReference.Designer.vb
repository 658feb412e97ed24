Partial Public Class VisualReference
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

    Friend WithEvents cmbReference As System.Windows.Forms.ComboBox
    Friend WithEvents oToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents cmbAux As System.Windows.Forms.ComboBox
    Private components As System.ComponentModel.IContainer

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmbReference = New System.Windows.Forms.ComboBox
        Me.lblName = New System.Windows.Forms.Label
        Me.cmbAux = New System.Windows.Forms.ComboBox
        Me.oToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmbReference
        '
        Me.cmbReference.BackColor = System.Drawing.Color.Cyan
        Me.cmbReference.Location = New System.Drawing.Point(0, 0)
        Me.cmbReference.Name = "cmbReference"
        Me.cmbReference.Size = New System.Drawing.Size(232, 21)
        Me.cmbReference.TabIndex = 0
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(312, 0)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(200, 21)
        Me.lblName.TabIndex = 1
        Me.lblName.Text = "Name Goes Here!!"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbAux
        '
        Me.cmbAux.BackColor = System.Drawing.SystemColors.Control
        Me.cmbAux.Enabled = False
        Me.cmbAux.Location = New System.Drawing.Point(240, 0)
        Me.cmbAux.Name = "cmbAux"
        Me.cmbAux.Size = New System.Drawing.Size(64, 21)
        Me.cmbAux.TabIndex = 2
        '
        'VisualReference
        '
        Me.BackColor = System.Drawing.Color.LightBlue
        Me.Controls.Add(Me.cmbAux)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.cmbReference)
        Me.Name = "VisualReference"
        Me.Size = New System.Drawing.Size(512, 21)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
