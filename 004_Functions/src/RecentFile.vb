''' <summary>
''' The list of recently opened files, most recent first. It is kept in a text file beside the
''' program, one path a line, named after Application_Name and Session_ID.
''' </summary>
Public Class RecentFile
    Public Application_Name As String
    Public Session_ID As String

    Private ReadOnly Property ListFile() As String
        Get
            Return IO.Path.Combine(Application.StartupPath, Application_Name & "_" & Session_ID & ".recent")
        End Get
    End Property

    ''' <summary>
    ''' Puts Path at the top of the list; an earlier entry of the same path is dropped.
    ''' </summary>
    Public Sub SaveItem(ByVal Path As String)
        If Path = "" Then Exit Sub
        Dim Items() As String = {Path}
        If IO.File.Exists(ListFile) Then
            For Each Item As String In IO.File.ReadAllLines(ListFile)
                If Not String.Equals(Item, Path, StringComparison.OrdinalIgnoreCase) Then
                    ReDim Preserve Items(Items.Length)
                    Items(Items.Length - 1) = Item
                End If
            Next
        End If
        IO.File.WriteAllLines(ListFile, Items)
    End Sub

    ''' <summary>
    ''' Column 0 holds the paths, most recent first; files that no longer exist are left out.
    ''' </summary>
    Public Function GetRecentFilesList() As DataTable
        Dim Table As New DataTable("RecentFiles")
        Table.Columns.Add("Path", GetType(String))
        If IO.File.Exists(ListFile) Then
            For Each Item As String In IO.File.ReadAllLines(ListFile)
                If IO.File.Exists(Item) Then Table.Rows.Add(Item)
            Next
        End If
        Return Table
    End Function
End Class
