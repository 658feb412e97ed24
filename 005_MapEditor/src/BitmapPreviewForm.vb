Public Class BitmapPreviewForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The extra 6 and 30 pixels leave room for the border and title bar.
    ''' </summary>
    Public Sub ResizeToPreview(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreviewBox.SizeChanged
        Me.Width = PreviewBox.Width + 6
        Me.Height = PreviewBox.Height + 30
    End Sub
End Class
