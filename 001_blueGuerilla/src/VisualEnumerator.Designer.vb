Partial Public Class VisualEnumerator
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

    Friend WithEvents cmbEnum As System.Windows.Forms.ComboBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents oToolTip As System.Windows.Forms.ToolTip
    Private components As System.ComponentModel.IContainer

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmbEnum = New System.Windows.Forms.ComboBox
        Me.lblName = New System.Windows.Forms.Label
        Me.oToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmbEnum
        '
        Me.cmbEnum.BackColor = System.Drawing.Color.LightCyan
        Me.cmbEnum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEnum.Location = New System.Drawing.Point(0, 0)
        Me.cmbEnum.Name = "cmbEnum"
        Me.cmbEnum.Size = New System.Drawing.Size(120, 21)
        Me.cmbEnum.TabIndex = 0
        '
        'lblName
        '
        Me.lblName.BackColor = System.Drawing.Color.Transparent
        Me.lblName.Location = New System.Drawing.Point(128, 0)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(384, 21)
        Me.lblName.TabIndex = 1
        Me.lblName.Text = "Name of enumerator."
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'VisualEnumerator
        '
        Me.BackColor = System.Drawing.Color.LightBlue
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.cmbEnum)
        Me.Name = "VisualEnumerator"
        Me.Size = New System.Drawing.Size(512, 21)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
