Namespace Global.Xml_Library

    Partial Class XMLGUI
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

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Friend WithEvents PluginPanel As System.Windows.Forms.Panel
        Friend WithEvents PluginView As blueGuerilla.VisualTag
        Friend WithEvents SaveButton As System.Windows.Forms.Button

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.PluginPanel = New System.Windows.Forms.Panel
            Me.PluginView = New blueGuerilla.VisualTag
            Me.SaveButton = New System.Windows.Forms.Button
            Me.PluginPanel.SuspendLayout()
            Me.SuspendLayout()
            '
            'PluginPanel
            '
            Me.PluginPanel.AutoScroll = True
            Me.PluginPanel.Controls.Add(Me.PluginView)
            Me.PluginPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.PluginPanel.Location = New System.Drawing.Point(0, 24)
            Me.PluginPanel.Name = "pnlPlugin"
            Me.PluginPanel.Size = New System.Drawing.Size(374, 426)
            Me.PluginPanel.TabIndex = 1
            '
            'PluginView
            '
            Me.PluginView.Location = New System.Drawing.Point(0, 0)
            Me.PluginView.Name = "vtgPlugin"
            Me.PluginView.Size = New System.Drawing.Size(552, 120)
            Me.PluginView.TabIndex = 0
            '
            'SaveButton
            '
            Me.SaveButton.Dock = System.Windows.Forms.DockStyle.Top
            Me.SaveButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.SaveButton.Location = New System.Drawing.Point(0, 0)
            Me.SaveButton.Name = "btnSave"
            Me.SaveButton.Size = New System.Drawing.Size(374, 24)
            Me.SaveButton.TabIndex = 0
            Me.SaveButton.Text = "Save"
            '
            'XMLGUI
            '
            Me.BackColor = System.Drawing.Color.LightBlue
            Me.Controls.Add(Me.PluginPanel)
            Me.Controls.Add(Me.SaveButton)
            Me.Name = "XMLGUI"
            Me.Size = New System.Drawing.Size(374, 450)
            Me.PluginPanel.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
