''' <summary>
''' Script String Editor: lists the map's script strings and rewrites one in place.
''' </summary>
Public Class MapInfoForm

    Public Sub New(ByVal map As Functions.Functions.HaloMapStruct)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        mapData = map
        For i As Integer = 0 To mapData.ScriptRefCount - 1
            StringList.Items.Add(New ListViewItem(New String() {CStr(i), Hex(mapData.ScriptOffsets(i)), mapData.Scripts(i)}))
        Next
    End Sub

    ''' <summary>
    ''' Scripts is shared with the caller's map, so a rewritten string shows there too.
    ''' </summary>
    Dim mapData As Functions.Functions.HaloMapStruct

    Private Sub StringList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StringList.SelectedIndexChanged
        ' The event also runs when the selection is cleared, and then there is nothing to edit.
        WriteButton.Enabled = StringList.SelectedIndices.Count = 1
        If Not WriteButton.Enabled Then Return
        ' Strings are rewritten in place and cannot grow.
        StringTextBox.MaxLength = Len(mapData.Scripts(StringList.SelectedIndices(0)))
        StringTextBox.Text = mapData.Scripts(StringList.SelectedIndices(0))
    End Sub

    Private Sub WriteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WriteButton.Click
        Dim index As Integer = StringList.SelectedIndices(0)
        WriteScriptString(index, StringTextBox.Text)
        StringList.Items(index).SubItems(2).Text = mapData.Scripts(index)
    End Sub

    ''' <summary>
    ''' Written like MainForm.WriteTagFilename writes a tag name: over the old bytes at exactly the
    ''' old length, cut to it if longer and padded with NUL if shorter, so "ab" over a 4-character
    ''' string writes a, b, 0, 0. The loader skips NULs after a terminator, so the table still
    ''' reads back string by string.
    ''' </summary>
    Private Sub WriteScriptString(ByVal index As Integer, ByVal newString As String)
        Dim stringLength As Integer = Len(mapData.Scripts(index))
        newString = newString.PadRight(stringLength, vbNullChar).Substring(0, stringLength)
        Dim fileStream As New IO.FileStream(mapData.MapFile, IO.FileMode.Open)
        fileStream.Seek(mapData.ScriptOffsets(index), IO.SeekOrigin.Begin)
        Dim charIndex As Integer
        For charIndex = 1 To stringLength
            fileStream.WriteByte(Asc(Mid(newString, charIndex, 1)))
        Next charIndex
        fileStream.Close()
        fileStream = Nothing
        mapData.Scripts(index) = newString.TrimEnd(vbNullChar)
    End Sub
End Class
