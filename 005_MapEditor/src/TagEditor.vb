''' <summary>
''' Edits one tag through its Tag Templates\&lt;class&gt;.xml description. SelectedTagIndex and Map are
''' set after construction, so the editor is built in Load.
''' </summary>
Public Class TagEditor

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public SelectedTagIndex As Integer
    Public Map As Functions.Functions.HaloMapStruct

    ''' <summary>
    ''' Pointers inside an sbsp are converted with the magic of the BSP that names the tag; every
    ''' other tag uses MapMagic.
    ''' </summary>
    Public Shared Function TagMagic(ByVal map As Functions.Functions.HaloMapStruct, ByVal tagIndex As Integer) As Long
        If map.Tags(tagIndex).TagType = "sbsp" Then
            For i As Integer = 0 To map.BspCount - 1
                If map.Bsp(i).Tag = tagIndex Then Return map.Bsp(i).Magic
            Next
        End If
        Return map.MapMagic
    End Function

    Private Sub TagEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Tag Editor - [" & Map.Tags(SelectedTagIndex).TagType & "] " & Map.Tags(SelectedTagIndex).Filename
        ' The same file name OnEditTagClick checked, with "<fx>" spelled "_fx_".
        TagView.InitialCall(Map, SelectedTagIndex, Application.StartupPath & "\Tag Templates\" & Replace(Map.Tags(SelectedTagIndex).TagType, "<fx>", "_fx_") & ".xml", TagMagic(Map, SelectedTagIndex))
    End Sub

    ''' <summary>
    ''' Writes the edited values over the tag's bytes in the map file.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        TagView.Save()
    End Sub
End Class
