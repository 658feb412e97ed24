Partial Class MapInfoForm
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
    Friend WithEvents StringList As System.Windows.Forms.ListView
    Friend WithEvents IndexColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents OffsetColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents StringColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents StringTextBox As System.Windows.Forms.TextBox
    Friend WithEvents WriteButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.StringList = New System.Windows.Forms.ListView
        Me.IndexColumn = New System.Windows.Forms.ColumnHeader
        Me.OffsetColumn = New System.Windows.Forms.ColumnHeader
        Me.StringColumn = New System.Windows.Forms.ColumnHeader
        Me.StringTextBox = New System.Windows.Forms.TextBox
        Me.WriteButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'StringList
        '
        Me.StringList.BackColor = System.Drawing.Color.LightBlue
        Me.StringList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.IndexColumn, Me.OffsetColumn, Me.StringColumn})
        Me.StringList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StringList.FullRowSelect = True
        Me.StringList.HideSelection = False
        Me.StringList.Location = New System.Drawing.Point(0, 0)
        Me.StringList.MultiSelect = False
        Me.StringList.Name = "lvwStrings"
        Me.StringList.Size = New System.Drawing.Size(424, 318)
        Me.StringList.TabIndex = 0
        Me.StringList.View = System.Windows.Forms.View.Details
        '
        'IndexColumn
        '
        Me.IndexColumn.Text = "Index"
        Me.IndexColumn.Width = 48
        '
        'OffsetColumn
        '
        Me.OffsetColumn.Text = "Offset"
        Me.OffsetColumn.Width = 72
        '
        'StringColumn
        '
        Me.StringColumn.Text = "String"
        Me.StringColumn.Width = 280
        '
        'StringTextBox
        '
        Me.StringTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StringTextBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StringTextBox.Location = New System.Drawing.Point(0, 318)
        Me.StringTextBox.Name = "txtString"
        Me.StringTextBox.Size = New System.Drawing.Size(424, 20)
        Me.StringTextBox.TabIndex = 1
        '
        'WriteButton
        '
        Me.WriteButton.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WriteButton.Enabled = False
        Me.WriteButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.WriteButton.Location = New System.Drawing.Point(0, 338)
        Me.WriteButton.Name = "btnWrite"
        Me.WriteButton.Size = New System.Drawing.Size(424, 24)
        Me.WriteButton.TabIndex = 2
        Me.WriteButton.Text = "Write String"
        '
        'MapInfoForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(424, 362)
        Me.Controls.Add(Me.StringList)
        Me.Controls.Add(Me.StringTextBox)
        Me.Controls.Add(Me.WriteButton)
        Me.Name = "MapInfo"
        Me.Text = "Script String Editor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
