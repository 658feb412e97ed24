Option Strict On

''' <summary>
''' This form has no controls. It only sets its own look.
''' </summary>
Public Class BatchExtractorForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
