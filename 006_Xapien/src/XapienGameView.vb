''' <summary>
''' Child form the Direct3D device draws into. Its key and mouse events drive the camera.
''' </summary>
Public Class XapienGameView

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

#End Region

End Class
