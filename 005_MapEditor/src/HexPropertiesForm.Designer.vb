Partial Public Class HexPropertiesForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents FloatLink As System.Windows.Forms.LinkLabel
    Friend WithEvents TagLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ScriptLink As System.Windows.Forms.LinkLabel
    Friend WithEvents PointerLink As System.Windows.Forms.LinkLabel
    Friend WithEvents AsciiLink As System.Windows.Forms.LinkLabel
    Friend WithEvents HexLink As System.Windows.Forms.LinkLabel
    Friend WithEvents IntegerLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ShortLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ByteLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ByteTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ShortTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IntegerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FloatTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HexTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AsciiTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PointerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ScriptComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TagComboBox As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ByteLink = New System.Windows.Forms.LinkLabel
        Me.ShortLink = New System.Windows.Forms.LinkLabel
        Me.IntegerLink = New System.Windows.Forms.LinkLabel
        Me.HexLink = New System.Windows.Forms.LinkLabel
        Me.AsciiLink = New System.Windows.Forms.LinkLabel
        Me.PointerLink = New System.Windows.Forms.LinkLabel
        Me.ScriptLink = New System.Windows.Forms.LinkLabel
        Me.TagLink = New System.Windows.Forms.LinkLabel
        Me.FloatLink = New System.Windows.Forms.LinkLabel
        Me.ByteTextBox = New System.Windows.Forms.TextBox
        Me.ShortTextBox = New System.Windows.Forms.TextBox
        Me.IntegerTextBox = New System.Windows.Forms.TextBox
        Me.FloatTextBox = New System.Windows.Forms.TextBox
        Me.HexTextBox = New System.Windows.Forms.TextBox
        Me.AsciiTextBox = New System.Windows.Forms.TextBox
        Me.PointerTextBox = New System.Windows.Forms.TextBox
        Me.ScriptComboBox = New System.Windows.Forms.ComboBox
        Me.TagComboBox = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'ByteLink
        '
        Me.ByteLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.ByteLink.Location = New System.Drawing.Point(8, 8)
        Me.ByteLink.Name = "lnkByte"
        Me.ByteLink.Size = New System.Drawing.Size(80, 16)
        Me.ByteLink.TabIndex = 0
        Me.ByteLink.TabStop = True
        Me.ByteLink.Text = "Byte"
        Me.ByteLink.VisitedLinkColor = System.Drawing.Color.DarkBlue
        '
        'ShortLink
        '
        Me.ShortLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.ShortLink.Location = New System.Drawing.Point(8, 32)
        Me.ShortLink.Name = "lnkShort"
        Me.ShortLink.Size = New System.Drawing.Size(80, 16)
        Me.ShortLink.TabIndex = 1
        Me.ShortLink.TabStop = True
        Me.ShortLink.Text = "Short"
        Me.ShortLink.VisitedLinkColor = System.Drawing.Color.DarkBlue
        '
        'IntegerLink
        '
        Me.IntegerLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.IntegerLink.Location = New System.Drawing.Point(8, 56)
        Me.IntegerLink.Name = "lnkInt"
        Me.IntegerLink.Size = New System.Drawing.Size(80, 16)
        Me.IntegerLink.TabIndex = 2
        Me.IntegerLink.TabStop = True
        Me.IntegerLink.Text = "Integer"
        Me.IntegerLink.VisitedLinkColor = System.Drawing.Color.DarkBlue
        '
        'HexLink
        '
        Me.HexLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.HexLink.Location = New System.Drawing.Point(8, 128)
        Me.HexLink.Name = "lnkHex"
        Me.HexLink.Size = New System.Drawing.Size(80, 16)
        Me.HexLink.TabIndex = 3
        Me.HexLink.TabStop = True
        Me.HexLink.Text = "Hex"
        Me.HexLink.VisitedLinkColor = System.Drawing.Color.DarkBlue
        '
        'AsciiLink
        '
        Me.AsciiLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.AsciiLink.Location = New System.Drawing.Point(8, 152)
        Me.AsciiLink.Name = "lnkAscii"
        Me.AsciiLink.Size = New System.Drawing.Size(80, 16)
        Me.AsciiLink.TabIndex = 4
        Me.AsciiLink.TabStop = True
        Me.AsciiLink.Text = "Ascii"
        Me.AsciiLink.VisitedLinkColor = System.Drawing.Color.DarkBlue
        '
        'PointerLink
        '
        Me.PointerLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.PointerLink.Location = New System.Drawing.Point(8, 176)
        Me.PointerLink.Name = "lnkPointer"
        Me.PointerLink.Size = New System.Drawing.Size(80, 16)
        Me.PointerLink.TabIndex = 5
        Me.PointerLink.TabStop = True
        Me.PointerLink.Text = "Pointer"
        Me.PointerLink.VisitedLinkColor = System.Drawing.Color.DarkBlue
        '
        'ScriptLink
        '
        Me.ScriptLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.ScriptLink.Location = New System.Drawing.Point(8, 200)
        Me.ScriptLink.Name = "lnkScript"
        Me.ScriptLink.Size = New System.Drawing.Size(80, 16)
        Me.ScriptLink.TabIndex = 6
        Me.ScriptLink.TabStop = True
        Me.ScriptLink.Text = "Script"
        Me.ScriptLink.VisitedLinkColor = System.Drawing.Color.DarkBlue
        '
        'TagLink
        '
        Me.TagLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.TagLink.Location = New System.Drawing.Point(8, 104)
        Me.TagLink.Name = "lnkTag"
        Me.TagLink.Size = New System.Drawing.Size(80, 16)
        Me.TagLink.TabIndex = 7
        Me.TagLink.TabStop = True
        Me.TagLink.Text = "Tag"
        Me.TagLink.VisitedLinkColor = System.Drawing.Color.DarkBlue
        '
        'FloatLink
        '
        Me.FloatLink.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.FloatLink.Location = New System.Drawing.Point(8, 80)
        Me.FloatLink.Name = "lnkFloat"
        Me.FloatLink.Size = New System.Drawing.Size(80, 16)
        Me.FloatLink.TabIndex = 8
        Me.FloatLink.TabStop = True
        Me.FloatLink.Text = "Float"
        Me.FloatLink.VisitedLinkColor = System.Drawing.Color.DarkBlue
        '
        'ByteTextBox
        '
        Me.ByteTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ByteTextBox.Location = New System.Drawing.Point(96, 6)
        Me.ByteTextBox.MaxLength = 4
        Me.ByteTextBox.Name = "txtByte"
        Me.ByteTextBox.ReadOnly = True
        Me.ByteTextBox.Size = New System.Drawing.Size(336, 20)
        Me.ByteTextBox.TabIndex = 9
        Me.ByteTextBox.Text = "Not Available"
        '
        'ShortTextBox
        '
        Me.ShortTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ShortTextBox.Location = New System.Drawing.Point(96, 30)
        Me.ShortTextBox.MaxLength = 6
        Me.ShortTextBox.Name = "txtShort"
        Me.ShortTextBox.ReadOnly = True
        Me.ShortTextBox.Size = New System.Drawing.Size(336, 20)
        Me.ShortTextBox.TabIndex = 10
        Me.ShortTextBox.Text = "Not Available"
        '
        'IntegerTextBox
        '
        Me.IntegerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IntegerTextBox.Location = New System.Drawing.Point(96, 54)
        Me.IntegerTextBox.MaxLength = 24
        Me.IntegerTextBox.Name = "txtInt"
        Me.IntegerTextBox.ReadOnly = True
        Me.IntegerTextBox.Size = New System.Drawing.Size(336, 20)
        Me.IntegerTextBox.TabIndex = 11
        Me.IntegerTextBox.Text = "Not Available"
        '
        'FloatTextBox
        '
        Me.FloatTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FloatTextBox.Location = New System.Drawing.Point(96, 78)
        Me.FloatTextBox.MaxLength = 24
        Me.FloatTextBox.Name = "txtFloat"
        Me.FloatTextBox.ReadOnly = True
        Me.FloatTextBox.Size = New System.Drawing.Size(336, 20)
        Me.FloatTextBox.TabIndex = 12
        Me.FloatTextBox.Text = "Not Available"
        '
        'HexTextBox
        '
        Me.HexTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HexTextBox.Location = New System.Drawing.Point(96, 126)
        Me.HexTextBox.MaxLength = 64
        Me.HexTextBox.Name = "txtHex"
        Me.HexTextBox.ReadOnly = True
        Me.HexTextBox.Size = New System.Drawing.Size(336, 20)
        Me.HexTextBox.TabIndex = 13
        Me.HexTextBox.Text = "Not Available"
        '
        'AsciiTextBox
        '
        Me.AsciiTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AsciiTextBox.Location = New System.Drawing.Point(96, 150)
        Me.AsciiTextBox.MaxLength = 32
        Me.AsciiTextBox.Name = "txtAscii"
        Me.AsciiTextBox.ReadOnly = True
        Me.AsciiTextBox.Size = New System.Drawing.Size(336, 20)
        Me.AsciiTextBox.TabIndex = 14
        Me.AsciiTextBox.Text = "Not Available"
        '
        'PointerTextBox
        '
        Me.PointerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PointerTextBox.Location = New System.Drawing.Point(96, 174)
        Me.PointerTextBox.MaxLength = 24
        Me.PointerTextBox.Name = "txtPointer"
        Me.PointerTextBox.ReadOnly = True
        Me.PointerTextBox.Size = New System.Drawing.Size(336, 20)
        Me.PointerTextBox.TabIndex = 15
        Me.PointerTextBox.Text = "Not Available"
        '
        'ScriptComboBox
        '
        Me.ScriptComboBox.Enabled = False
        Me.ScriptComboBox.Location = New System.Drawing.Point(96, 198)
        Me.ScriptComboBox.Name = "cmbScript"
        Me.ScriptComboBox.Size = New System.Drawing.Size(336, 21)
        Me.ScriptComboBox.TabIndex = 16
        Me.ScriptComboBox.Text = "Not Available"
        '
        'TagComboBox
        '
        Me.TagComboBox.Enabled = False
        Me.TagComboBox.Location = New System.Drawing.Point(96, 102)
        Me.TagComboBox.Name = "cmbTag"
        Me.TagComboBox.Size = New System.Drawing.Size(336, 21)
        Me.TagComboBox.TabIndex = 17
        Me.TagComboBox.Text = "Not Available"
        '
        'HexProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(442, 224)
        Me.Controls.Add(Me.TagComboBox)
        Me.Controls.Add(Me.ScriptComboBox)
        Me.Controls.Add(Me.PointerTextBox)
        Me.Controls.Add(Me.AsciiTextBox)
        Me.Controls.Add(Me.HexTextBox)
        Me.Controls.Add(Me.FloatTextBox)
        Me.Controls.Add(Me.IntegerTextBox)
        Me.Controls.Add(Me.ShortTextBox)
        Me.Controls.Add(Me.ByteTextBox)
        Me.Controls.Add(Me.FloatLink)
        Me.Controls.Add(Me.TagLink)
        Me.Controls.Add(Me.ScriptLink)
        Me.Controls.Add(Me.PointerLink)
        Me.Controls.Add(Me.AsciiLink)
        Me.Controls.Add(Me.HexLink)
        Me.Controls.Add(Me.IntegerLink)
        Me.Controls.Add(Me.ShortLink)
        Me.Controls.Add(Me.ByteLink)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "HexProperties"
        Me.Text = "Hex Properties"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
