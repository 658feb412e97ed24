' Stand-in for the TD.Eyefinder navigation bar: a panel that shows one pane at a time under a header,
' with a row of buttons (one per pane, named by the pane's Text) to switch between them.
Namespace TD.Eyefinder

    Public Class NavigationPane
        Inherits Panel

        Public Property LargeImage As Image
    End Class

    Public Class Office2003Renderer
        Public Enum Office2003ColorScheme
            Blue = 0
            Olive = 1
            Silver = 2
        End Enum

        ' Light (pane) and dark (header) colour of each scheme, in enum order.
        Private Shared ReadOnly Light As Color() = {Color.FromArgb(221, 236, 254), Color.FromArgb(244, 247, 222), Color.FromArgb(243, 244, 250)}
        Friend Shared ReadOnly Dark As Color() = {Color.FromArgb(129, 169, 226), Color.FromArgb(183, 198, 145), Color.FromArgb(153, 151, 181)}

        Public Property ColorScheme As Office2003ColorScheme

        Public ReadOnly Property PaneBackgroundColor1 As Color
            Get
                Return Light(ColorScheme)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Panes fill the space between the 25-pixel header and the button row; only SelectedPane is
    ''' visible. The first pane added is selected until SelectedPane is set.
    ''' </summary>
    Public Class NavigationBar
        Inherits Panel

        Private Const ButtonHeight As Integer = 30
        Private ReadOnly _buttons As New List(Of Button)
        Private _selectedPane As NavigationPane

        Public ReadOnly Property Renderer As New Office2003Renderer
        Public Property HeaderFont As Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Public Property PaneFont As Font = New Font("Tahoma", 8.25!, FontStyle.Bold)

        Public Sub New()
            DockPadding.Top = 26
            DockPadding.Bottom = ButtonHeight + 1
        End Sub

        Public Property SelectedPane As NavigationPane
            Get
                Return _selectedPane
            End Get
            Set(ByVal value As NavigationPane)
                _selectedPane = value
                For Each c As Control In Controls
                    If TypeOf c Is NavigationPane Then c.Visible = c Is value
                Next
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim pane As NavigationPane = TryCast(e.Control, NavigationPane)
            If pane Is Nothing Then Return
            pane.Dock = DockStyle.Fill
            Dim b As New Button With {.Text = pane.Text, .FlatStyle = FlatStyle.Flat}
            AddHandler b.Click, Sub() SelectedPane = pane
            AddHandler pane.TextChanged, Sub()
                                             b.Text = pane.Text
                                             Invalidate()
                                         End Sub
            _buttons.Add(b)
            Controls.Add(b)
            If _selectedPane Is Nothing Then SelectedPane = pane Else pane.Visible = False
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            For i As Integer = 0 To _buttons.Count - 1
                _buttons(i).Font = PaneFont
                _buttons(i).SetBounds(i * Width \ _buttons.Count, Height - ButtonHeight, (i + 1) * Width \ _buttons.Count - i * Width \ _buttons.Count, ButtonHeight)
            Next
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim header As New Rectangle(0, 0, Width, 25)
            Using b As New SolidBrush(Office2003Renderer.Dark(Renderer.ColorScheme))
                e.Graphics.FillRectangle(b, header)
            End Using
            If _selectedPane IsNot Nothing Then TextRenderer.DrawText(e.Graphics, _selectedPane.Text, HeaderFont, header, Color.White, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class

End Namespace
