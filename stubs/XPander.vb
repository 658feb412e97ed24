' Stand-in for the XPanderControl library: XPander is a panel under a 25-pixel caption bar that collapses
' to the caption and expands again when the caption is clicked (if CanToggle); XPanderList stacks its
' XPanders top to bottom. No animation.
Namespace XPanderControl

    Public Class XPander
        Inherits Panel

        Public Enum CaptionStyleEnum
            Normal
        End Enum

        Public Enum ChevronStyleEnum
            Normal
        End Enum

        Private Const CaptionHeight As Integer = 25
        Private _captionText As String
        Private _collapsed As Boolean
        Private _expandedHeight As Integer

        Public Property Anchored As Boolean
        ''' <summary>
        ''' Animated, AnimationTime, the highlight images and the tooltip settings are only stored:
        ''' OnPaint never reads them and OnMouseClick resizes at once, whereas the library animates
        ''' the toggle and shows highlight images on hover.
        ''' </summary>
        Public Property Animated As Boolean
        Public Property AnimationTime As Integer
        Public Shadows Property BorderStyle As Border3DStyle = Border3DStyle.Flat
        Public Property CanToggle As Boolean = True
        Public Property CaptionFont As Font = New Font("Microsoft Sans Serif", 8.0!, FontStyle.Bold)
        Public Property CaptionStyle As CaptionStyleEnum
        Public Property ChevronStyle As ChevronStyleEnum
        Public Property CollapsedImage As Image
        Public Property CollapsedHighlightImage As Image
        Public Property ExpandedImage As Image
        Public Property ExpandedHighlightImage As Image
        Public Property ShowTooltips As Boolean
        Public Property TooltipText As String

        Public Property CaptionText As String
            Get
                Return _captionText
            End Get
            Set(ByVal value As String)
                _captionText = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Y >= CaptionHeight OrElse Not CanToggle Then Return
            If Not _collapsed Then _expandedHeight = Height
            _collapsed = Not _collapsed
            Height = If(_collapsed, CaptionHeight, _expandedHeight)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim caption As New Rectangle(0, 0, Width, CaptionHeight)
            e.Graphics.FillRectangle(SystemBrushes.ActiveCaption, caption)
            TextRenderer.DrawText(e.Graphics, _captionText, CaptionFont, New Rectangle(6, 0, Width - 30, CaptionHeight), SystemColors.ActiveCaptionText, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
            Dim image As Image = If(_collapsed, CollapsedImage, ExpandedImage)
            If image IsNot Nothing Then
                e.Graphics.DrawImage(image, Width - image.Width - 4, (CaptionHeight - image.Height) \ 2)
            ElseIf CanToggle Then
                ControlPaint.DrawScrollButton(e.Graphics, Width - 22, 4, 17, 17, If(_collapsed, ScrollButton.Down, ScrollButton.Up), ButtonState.Flat)
            End If
            ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, BorderStyle)
        End Sub
    End Class

    ''' <summary>Lays its visible XPanders out in Controls order, 8 pixels apart, full width.</summary>
    Public Class XPanderList
        Inherits Panel

        Public Property BackColorDark As Color
        Public Property BackColorLight As Color

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim y As Integer = 8 + AutoScrollPosition.Y
            For Each c As Control In Controls
                If TypeOf c Is XPander AndAlso c.Visible Then
                    c.SetBounds(8, y, ClientSize.Width - 16, c.Height)
                    y += c.Height + 8
                End If
            Next
        End Sub

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            Using b As New Drawing2D.LinearGradientBrush(ClientRectangle, BackColorLight, BackColorDark, Drawing2D.LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(b, ClientRectangle)
            End Using
        End Sub
    End Class

End Namespace
