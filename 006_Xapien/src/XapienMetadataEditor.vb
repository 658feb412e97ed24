''' <summary>
''' Child form with no content, shown beside the game view in the frame.
''' </summary>
Public Class XapienMetadataEditor

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

#End Region

End Class
