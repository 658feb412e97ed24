Option Strict On
Option Explicit On 

''' <summary>
''' Tree list that BuildMap fills and shows when debug is requested.
''' </summary>
Public Class ListForm

#Region " Windows Form Designer generated code "

#Region " System Defined "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
#End Region

#End Region


End Class
