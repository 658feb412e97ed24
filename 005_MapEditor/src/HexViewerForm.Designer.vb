Partial Class HexViewerForm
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
    Friend WithEvents HexBox As System.Windows.Forms.RichTextBox
    Friend WithEvents InterpretItem As System.Windows.Forms.MenuItem
    Friend Shadows WithEvents ContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents HighlightItem As System.Windows.Forms.MenuItem
    Friend WithEvents ValueInfoItem As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.HexBox = New System.Windows.Forms.RichTextBox
        Me.ContextMenu = New System.Windows.Forms.ContextMenu
        Me.InterpretItem = New System.Windows.Forms.MenuItem
        Me.HighlightItem = New System.Windows.Forms.MenuItem
        Me.ValueInfoItem = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'HexBox
        '
        Me.HexBox.BackColor = System.Drawing.Color.LightBlue
        Me.HexBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HexBox.ContextMenu = Me.ContextMenu
        Me.HexBox.DetectUrls = False
        Me.HexBox.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HexBox.HideSelection = False
        Me.HexBox.Location = New System.Drawing.Point(8, 8)
        Me.HexBox.Name = "rtbHex"
        Me.HexBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical
        Me.HexBox.Size = New System.Drawing.Size(432, 280)
        Me.HexBox.TabIndex = 0
        Me.HexBox.Text = "J005UCK5 FFUCKJ00 BA5TARD5 KEEP50UT"
        '
        'ContextMenu
        '
        Me.ContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.InterpretItem, Me.HighlightItem, Me.ValueInfoItem})
        '
        'InterpretItem
        '
        Me.InterpretItem.Index = 0
        Me.InterpretItem.Text = "Interpret"
        '
        'HighlightItem
        '
        Me.HighlightItem.Index = 1
        Me.HighlightItem.Text = "Highlight Block"
        '
        'ValueInfoItem
        '
        Me.ValueInfoItem.Index = 2
        Me.ValueInfoItem.Text = "Value Information"
        '
        'HexViewerForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(448, 296)
        Me.Controls.Add(Me.HexBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Dissassembler"
        Me.Text = "Dissassembler"
        Me.ResumeLayout(False)

    End Sub

End Class
