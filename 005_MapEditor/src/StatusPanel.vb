''' <summary>
''' Map browser: the map's tags grouped by class as Map.Tree holds them, with the selected tag's
''' meta offset, size and ID.
''' </summary>
Public Class StatusPanel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Dim mapData As Functions.Functions.HaloMapStruct

    ''' <summary>
    ''' Copies the class and tag nodes; each tag node's Tag is its index into Map.Tags.
    ''' </summary>
    Public Sub LoadHaloMap(ByVal map As Functions.Functions.HaloMapStruct)
        mapData = map
        Me.Text = "Map Browser - " & map.Title
        TagTree.Nodes.Clear()
        For Each classNode As TreeNode In map.Tree.Nodes
            TagTree.Nodes.Add(CType(classNode.Clone(), TreeNode))
        Next
    End Sub

    Private Sub TagTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TagTree.AfterSelect
        ' Class nodes hold the class name and show no details; tag nodes hold the tag index.
        If IsNumeric(e.Node.Tag) Then
            With mapData.Tags(CInt(e.Node.Tag))
                DetailsLabel.Text = "Meta Offset: 0x" & Hex(.MetaOffset) & vbCrLf & "Meta Size: " & CStr(.MetaSize) & vbCrLf & "ID: 0x" & Hex(CInt(.Identifier))
            End With
        Else
            DetailsLabel.Text = ""
        End If
    End Sub
End Class
