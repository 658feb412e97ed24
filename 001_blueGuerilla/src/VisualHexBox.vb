Partial Public Class VisualHexBox
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tool window with one docked text box in a fixed-width font.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
