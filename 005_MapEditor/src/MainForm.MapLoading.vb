' Loads a Halo map file into the editor window and fills its views. LoadMap calls Map.Load, then
' builds the tag tree, the header labels and the tag combo boxes, and finally records the file in
' the recent list. The tag tree is built either by copying a grouped source tree or by splitting
' each tag filename on backslashes and nesting folder nodes through AddPathNodes and
' FindNodeIndex; each tag's node is stored on the tag. ShowTagReferences reads a tag's metadata as
' 32-bit words held as decimal strings and scans them for tag references, lone tag ids, reflexives
' or script string references, depending on the checked option. The index lookups scan their
' arrays in order and return -1 when nothing matches.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the tag tree view from scratch using whichever view option is checked; when neither
    ''' is checked the tree is left empty. In the grouped view, the source tree's child nodes must
    ''' carry tag indices in their Tag, because those values index Map.Tags.
    ''' </summary>
    Public Sub PopulateTagTree(ByVal tree As TreeView)
        GetTagTree().Nodes.Clear()
        Dim groupNode As TreeNode
        Dim tagNode As TreeNode
        Dim i As Integer
        Dim j As Integer
        Dim x As Integer
        Dim fileNode As TreeNode

        If GetGroupByTypeOption().Checked = True Then

            ' Each top-level node of the source tree becomes a group, and its Tag is copied
            ' unchanged.
            For i = 0 To tree.GetNodeCount(False) - 1
                groupNode = New TreeNode
                groupNode.Text = tree.Nodes(i).Text
                groupNode.Tag = tree.Nodes(i).Tag
                groupNode.ImageIndex = 0
                groupNode.SelectedImageIndex = 0
                For j = 0 To tree.Nodes(i).GetNodeCount(False) - 1
                    tagNode = New TreeNode
                    tagNode.Text = tree.Nodes(i).Nodes(j).Text
                    tagNode.Tag = tree.Nodes(i).Nodes(j).Tag
                    ' Image 2 marks the listed tag types and image 1 all others; image 3 is shown
                    ' for any selected tag.
                    Select Case Map.Tags(tagNode.Tag).TagType
                        Case "mode", "bitm", "snd!", "PRTM", "sbsp", "ltmp", "mod2"
                            tagNode.ImageIndex = 2
                        Case Else
                            tagNode.ImageIndex = 1
                    End Select
                    tagNode.SelectedImageIndex = 3
                    ' Storing the node on the tag record lets other code reach the tree entry from
                    ' the tag.
                    Map.Tags(tagNode.Tag).Node = tagNode
                    groupNode.Nodes.Add(tagNode)
                Next
                ' GetNodeCount(True) counts all descendants, which here are only the tag nodes
                ' just added; a group with 3 tags reads "Name (3 Items)", and one with a single
                ' tag reads "Name (1 Item)".
                If groupNode.GetNodeCount(True) = 1 Then
                    groupNode.Text = groupNode.Text & " (1 Item)"
                Else
                    groupNode.Text = groupNode.Text & " (" & groupNode.GetNodeCount(True).ToString & " Items)"
                End If
                GetTagTree().Nodes.Add(groupNode)
            Next
        ElseIf GetFolderViewOption().Checked = True Then
            ' Folder view: one leaf per tag, placed under nested folder nodes made from the
            ' backslash-separated parts of its filename.
            For x = 0 To Map.TagCount - 1
                fileNode = New TreeNode
                Dim pathParts() As String = Split(Map.Tags(x).Filename, "\")
                Select Case Map.Tags(x).TagType
                    Case "mode", "bitm", "snd!", "PRTM", "sbsp", "ltmp"
                        fileNode.ImageIndex = 2
                    Case Else
                        fileNode.ImageIndex = 1
                End Select
                fileNode.SelectedImageIndex = 3
                ' The leaf shows only the part after the last backslash plus the tag type, so
                ' "a\b\c" of type "bitm" becomes "c.bitm". A filename without a backslash gives
                ' LastIndexOf -1, so the whole name is used.
                fileNode.Text = Map.Tags(x).Filename.Substring(Map.Tags(x).Filename.LastIndexOf("\") + 1) & "." & Map.Tags(x).TagType
                ' Here the Tag holds the tag's index in Map.Tags, the same kind of value the
                ' grouped view copies from the source tree.
                fileNode.Tag = x
                Map.Tags(x).Node = fileNode
                ' Index 0 starts the walk at the top-level folder. The last path part is not made
                ' a folder; the leaf takes its place.
                AddPathNodes(pathParts, 0, GetTagTree().Nodes, fileNode)
                pathParts = Nothing
            Next

        End If


    End Sub
    ''' <summary>
    ''' Lists every tag of the given type by filename, in Map.Tags order, and appends a "Nulled Out"
    ''' entry last. Selecting index 0 picks the first matching tag, or "Nulled Out" when the type
    ''' has none, so the combo always ends with a selection.
    ''' </summary>
    Public Sub FillComboByTagType(ByVal combo As ComboBox, ByVal tagType As String)
        combo.Items.Clear()
        Dim i As Integer
        For i = 0 To Map.TagCount - 1
            If Map.Tags(i).TagType = tagType Then
                combo.Items.Add(Map.Tags(i).Filename)
            End If
        Next
        combo.Items.Add("Nulled Out")
        combo.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' fileName must contain a backslash or a '/', since the directory is cut at its last one. The map
    ''' needs at least one tag, because tag 0 supplies displayed offsets.
    ''' </summary>
    Public Sub LoadMap(ByVal fileName As String, Optional ByVal doChecksum As Boolean = False)
        ' DoEvents lets the window repaint before the load blocks.
        Application.DoEvents()
        Map.MapFile = fileName
        ' The directory excludes the trailing separator, so "C:\maps\x.map" gives "C:\maps".
        Map.MapDir = fileName.Substring(0, fileName.LastIndexOfAny("\/".ToCharArray))
        Map.Load()
        ' A rejected file (MapFile cleared, or a compressed Halo 1 map) leaves the window as Close does.
        If Map.MapFile = "" Or (Map.Format = Functions.Functions.HaloMapStruct.HaloFormat.Halo1 And Map.Compression) Then ResetMapView(Nothing, Nothing) : Exit Sub
        PopulateTagTree(Map.Tree)
        ' Adding 2^32 to a negative magic shows it as its unsigned 32-bit value: -1 becomes
        ' 4294967295, shown as FFFFFFFF.
        If Map.MapMagic < 0 Then
            GetMapMagicLabel().Text = "Map Magic - " & Hex(Map.MapMagic + 4294967296)
        Else
            GetMapMagicLabel().Text = "Map Magic - " & Hex(Map.MapMagic)
        End If
        Application.DoEvents()
        ' Halo 1 takes the string offset from the first tag's filename offset.
        If Map.Format = Functions.Functions.HaloMapStruct.HaloFormat.Halo1 Then
            GetChecksumLabel().Text = "Checksum - Not Applicable"
            GetHashLabel().Text = "Hash - Not Applicable"
            GetStringIndexOffsetLabel().Text = "String Index Offset - 0x" & Hex(Map.Tags(0).FilenameOffset)
        Else
            GetStringIndexOffsetLabel().Text = "String Index Offset - 0x" & Hex(Map.StringOffset)
            GetHashLabel().Text = "Hash - 0x" & Hex(Map.Hash)
            ' ComputeChecksum must run before the label reads Map.Checksum. When no checksum is
            ' requested, the label says Unknown instead.
            If doChecksum Then
                ComputeChecksum()
                GetChecksumLabel().Text = "Checksum - 0x" & Hex(Map.Checksum)
            Else
                GetChecksumLabel().Text = "Checksum - Unknown"
            End If
        End If

        ' Only one of the two header panels is shown, matching the map format.
        If Map.Format = Functions.Functions.HaloMapStruct.HaloFormat.Halo1 Then
            GetHalo2DataXPander().Visible = False
            GetHalo1DataXPander().Visible = True
        Else
            GetHalo2DataXPander().Visible = True
            GetHalo1DataXPander().Visible = False
        End If
        GetMapNameLabel().Text = "Map Name - " & Map.MapName
        GetTagCountLabel().Text = "Tag Count - " & Map.TagCount.ToString
        GetTagIndexOffsetLabel().Text = "Tag Index Offset - 0x" & Hex(Map.PointerToIndex)
        GetMetadataOffsetLabel().Text = "Metadata Offset - 0x" & Hex(Map.Tags(0).MetaOffset)
        ' Both combo boxes are filled from Map.ExistingTags, which must hold at least one
        ' non-empty entry (see FillComboWithExistingTags).
        FillComboWithExistingTags(GetTagComboBox())
        FillComboWithExistingTags(GetSwapTagComboBox())
        ' The file enters the recent list only after a load that was not rejected, and the menu is
        ' rebuilt so the entry appears at once.
        RecentFiles.SaveItem(Map.MapFile)
        RebuildRecentFilesMenu()
        LoadLibraryPictures()
        Map.LoadMapArrays()

    End Sub

    ''' <summary>
    ''' Adds each non-empty ExistingTags entry in order. Setting SelectedIndex to 0 raises an
    ''' exception when no entry was added, so at least one non-empty entry is required.
    ''' </summary>
    Public Sub FillComboWithExistingTags(ByVal combo As ComboBox)
        combo.Items.Clear()
        Dim i As Integer
        For i = 0 To Map.ExistingTags.Length - 1
            If Map.ExistingTags(i) <> "" Then
                combo.Items.Add(Map.ExistingTags(i))
            End If
        Next
        combo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Opens a map without computing the checksum, then shows or hides the format-specific menus.
    ''' </summary>
    Private Sub OnOpenMapClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileOpen.Click
        GetOpenDialog().Title = "Select a map to open."

        GetOpenDialog().Filter = "Halo 2 Map|*.map|All Files|*.*"
        GetOpenDialog().FileName = "*.map"
        ' The wait cursor is set, and DoEvents lets it appear, before the dialog and the load.
        ' Both exit paths restore the default cursor.
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        If GetOpenDialog().ShowDialog = DialogResult.OK Then
            LoadMap(GetOpenDialog().FileName)
            ' An empty MapFile means LoadMap rejected the file, so the title and menus are left
            ' alone.
            If Map.MapFile = "" Then Me.Cursor = Cursors.Default : Exit Sub
            Me.Text = "ADI: " & Map.Title
            ' Shown first: on Mono, showing a menu shows all its items too.
            GetToolsMenuItem().Visible = True
            ' Halo 2 maps get the extra tool menus, and other formats hide them all. The
            ' shift-strings item is shown only while the string table is not yet shifted;
            ' otherwise its visibility is left as it was.
            If Map.Format = Functions.Functions.HaloMapStruct.HaloFormat.Halo2 Then
                If Not IsStringTableShifted() Then
                    GetMenuShiftStrings().Visible = True
                End If
                GetMenuCompiler().Visible = True
                GetBlueGuerillaMenuItem().Visible = True
                GetMenuBetaStuff().Visible = True
                GetTechnicalStuffMenuItem().Visible = True
                GetDebugStuffMenuItem().Visible = True
            Else
                GetMenuShiftStrings().Visible = False
                GetMenuCompiler().Visible = False
                GetBlueGuerillaMenuItem().Visible = False
                GetMenuBetaStuff().Visible = False
                GetTechnicalStuffMenuItem().Visible = False
                GetDebugStuffMenuItem().Visible = False
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Places leaf at the end of the folder path in parts, starting with parts(index) inside nodes.
    ''' Folder nodes are created only where none with that text exists, so tags in the same folder
    ''' share one node. For parts "objects", "weapons", "rifle", "objects" is found or made at the
    ''' root and "weapons" under it; at index 2, parts(3) is out of range, so leaf is added under
    ''' "weapons". index is ByRef and advances by one per level, and the return value is always
    ''' Nothing.
    ''' </summary>
    Public Function AddPathNodes(ByRef parts() As String, ByRef index As Integer, ByRef nodes As TreeNodeCollection, ByRef leaf As TreeNode) As TreeNode
        Dim folderNode As TreeNode
        Dim isLast As Boolean
        isLast = False

        Dim nextPart As String
        Try
            ' Reading one past the end raises IndexOutOfRangeException, and catching it is how the
            ' last part is detected. That part is represented by the leaf rather than by a folder.
            nextPart = parts(index + 1)
        Catch ex As Exception
            isLast = True
        End Try
        If isLast = True Then
            nodes.Add(leaf)
        Else
            ' A folder with this text is reused when it exists. The search then runs a second time
            ' to fetch that folder.
            If FindNodeIndex(nodes, parts(index)) < 0 Then
                folderNode = New TreeNode
                folderNode.Text = parts(index)
                nodes.Add(folderNode)
            Else
                folderNode = nodes(FindNodeIndex(nodes, parts(index)))
            End If
        End If


        index = index + 1
        If isLast = False Then
            ' Recurses one level deeper, into the chosen folder's children.
            AddPathNodes(parts, index, folderNode.Nodes, leaf)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the index of the first node whose Text equals text, or -1. The loop has no bound: it
    ''' steps until the collection indexer throws past the last node, and that exception yields -1.
    ''' An empty collection gives -1 at once.
    ''' </summary>
    Public Function FindNodeIndex(ByRef nodes As TreeNodeCollection, ByVal text As String) As Integer
        Dim i As Integer
        Dim result As Integer

        i = 0
        Try
            While 1
                If nodes(i).Text = text Then
                    result = i
                    GoTo found
                Else
                    i = i + 1
                End If
            End While
        Catch
            result = -1
        End Try
found:
        Return result
    End Function

    ''' <summary>
    ''' Writes the characters of text one by one as Char values, with no length prefix and no
    ''' terminator, unlike BinaryWriter.Write(String). Each character passes through Asc and Chr, a
    ''' round trip through the system ANSI code page, and the writer's encoding decides how many
    ''' bytes each one takes. An empty or Nothing text writes nothing.
    ''' </summary>
    Public Function WriteStringBytes(ByVal text As String, ByVal writer As BinaryWriter) As Object
        Dim i As Integer
        i = 1

        For i = 1 To Len(text)
            writer.Write(Chr(Asc(Mid(text, i, 1))))
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Converts each tag identifier to Double and compares it numerically with id, returning True
    ''' at the first match.
    ''' </summary>
    Public Function HasTagId(ByVal id As Integer) As Boolean
        Dim i As Integer
        For i = 0 To Map.TagCount - 1
            If CDbl(Map.Tags(i).Identifier) = id Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function HasTagIdentifier(ByVal identifier As String) As Boolean
        Dim i As Integer
        For i = 0 To Map.TagCount - 1
            If Map.Tags(i).Identifier = identifier Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' True when address lies after MapMagic and no more than MapLength past it; the low end is
    ''' excluded and the high end included. With MapMagic 1000 and MapLength 500, 1000 is False,
    ''' 1001 and 1500 are True, and 1501 is False.
    ''' </summary>
    Public Function IsInMapMagicRange(ByVal address As Int64) As Boolean
        If address > Map.MapMagic And address <= Map.MapMagic + Map.MapLength Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A reference is valid only for indexes 1 to ScriptRefCount - 1, so index 0 never counts. It
    ''' also needs length to equal that script string's length. The nested If keeps Map.Scripts from
    ''' being indexed out of range, since VB's And does not short-circuit.
    ''' </summary>
    Public Function IsValidScriptRef(ByVal reference As Integer, ByVal length As Integer) As Boolean
        If reference > 0 And reference < Map.ScriptRefCount Then
            If length = Map.Scripts(reference).Length Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same range test as IsInMapMagicRange, but measured from a supplied base instead of the map
    ''' magic.
    ''' </summary>
    Public Function IsInMapRangeAt(ByVal address As Long, ByVal baseAddress As Long) As Boolean
        If address > baseAddress And address <= baseAddress + Map.MapLength Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the position of the first BSP whose Tag equals tagId, or -1.
    ''' </summary>
    Public Function FindBspIndexByTag(ByVal tagId As Integer) As Integer
        Dim i As Integer

        For i = 0 To Map.BspCount - 1
            If Map.Bsp(i).Tag = tagId Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Turns a 32-bit value into a four-character code, one character per byte from most
    ''' significant to least. The first loop reverses the byte order of the hex text in two-digit
    ''' pieces, and the second makes a character of each piece; StrReverse then restores the
    ''' original order. For &amp;H11223344, swapped is "44332211", the characters come out
    ''' Chr(&amp;H44) down to Chr(&amp;H11), and the reversed result is Chr(&amp;H11),
    ''' Chr(&amp;H22), Chr(&amp;H33), Chr(&amp;H44).
    ''' </summary>
    Public Function FormatTagId(ByVal id As Integer) As String
        Dim hexText, swapped As String
        Dim i As Integer
        Dim j As Integer

        hexText = Hex(id)
        For i = 1 To 8 Step 2
            swapped = Mid(hexText, i, 2) & swapped
        Next


        For j = 1 To 8 Step 2
            FormatTagId = FormatTagId & Chr(CInt(Val("&H" & Mid(swapped, j, 2))))

        Next
        FormatTagId = StrReverse(FormatTagId)
        Return FormatTagId
    End Function

    ''' <summary>
    ''' Returns the index of the first tag whose type and filename both match, or -1.
    ''' </summary>
    Public Function FindTagIndex(ByVal tagType As String, ByVal filename As String) As Integer
        Dim i As Integer

        For i = 0 To Map.TagCount - 1
            If Map.Tags(i).TagType = tagType And Map.Tags(i).Filename = filename Then
                Return i
            End If
        Next
        Return -1

    End Function

    ''' <summary>
    ''' Uses the same numeric comparison as HasTagId but returns the index of the first match, or
    ''' -1, boxed as Object. Callers use the result to index Map.Tags.
    ''' </summary>
    Public Function FindTagIndexById(ByVal id As Integer) As Object
        Dim i As Integer

        For i = 0 To Map.TagCount - 1
            If CDbl(Map.Tags(i).Identifier) = id Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Seeks to the absolute file offset and reads count little-endian Int32 words, storing each as
    ''' its decimal text; callers turn them back into numbers with CInt or CDbl. values is replaced
    ''' by a new array of count elements, and a count of 0 gives an empty array. The reader is left
    ''' just after the last word read.
    ''' </summary>
    Public Function ReadStringArray(ByVal offset As Long, ByVal count As Long, ByRef values() As String, ByRef reader As BinaryReader) As Boolean
        Dim i As Integer

        ReDim values(count - 1)

        reader.BaseStream.Seek(offset, SeekOrigin.Begin)

        For i = 0 To count - 1
            values(i) = reader.ReadInt32
        Next
    End Function

    ''' <summary>
    ''' Returns the identifier of the first tag of that type. When there is none, the Integer -1 is
    ''' converted to the String "-1".
    ''' </summary>
    Public Function GetIdentifierByTagType(ByVal tagType As String) As String
        Dim i As Integer

        For i = 0 To Map.TagCount - 1
            If Map.Tags(i).TagType = tagType Then
                Return Map.Tags(i).Identifier
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns a new array holding first's elements followed by second's. With lengths 2 and 3 the
    ''' result has 5 elements, and result(2) comes from second(0). Neither array may be Nothing.
    ''' </summary>
    Public Function ConcatStringArrays(ByRef first() As String, ByRef second() As String) As String()
        Dim result(first.Length + second.Length - 1) As String
        Dim i As Integer
        For i = 0 To result.Length - 1
            If i < first.Length Then
                result(i) = first(i)
            Else
                result(i) = second((i - first.Length))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Opens the map file, scans the selected tag's metadata again and closes the file. The
    ''' FileStream constructor given only a FileMode asks for read and write access, so the file
    ''' must be writable and not held open by another writer.
    ''' </summary>
    Public Sub ReloadMetadata()
        Dim stream As FileStream
        Dim reader As BinaryReader


        stream = New FileStream(Map.MapFile, FileMode.Open)
        reader = New BinaryReader(stream)

        ShowTagReferences(SelectedTagIndex, reader)
        reader.Close()
        stream.Close()
        reader = Nothing
        stream = Nothing
    End Sub

    ''' <summary>
    ''' For every tag, including the target itself, reads the whole metadata as words and adds one
    ''' "type - filename" line per word equal to the target's identifier. A tag that holds the id
    ''' three times is listed three times. Items are appended without clearing the list, and each
    ''' read moves the shared reader.
    ''' </summary>
    Public Sub ListTagReferences(ByVal tagIndex As Integer, ByRef reader As BinaryReader)
        Dim i As Integer
        Dim values() As String
        Dim j As Integer
        For i = 0 To Map.TagCount - 1
            ReadStringArray(Map.Tags(i).MetaOffset, CLng(Map.Tags(i).MetaSize / 4), values, reader)
            For j = 0 To values.Length - 1
                If values(j) = Map.Tags(tagIndex).Identifier Then
                    GetItemsListView().Items.Add(Map.Tags(i).TagType & " - " & Map.Tags(i).Filename)
                End If
            Next
            values = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Clears the items list, reads the tag's metadata once as words and tests each word under the
    ''' checked option. Each item's Tag holds either the file offset of the matching word or a
    ''' descriptor holding that location. Referenced-by entries are added after the scan.
    ''' </summary>
    Public Sub ShowTagReferences(ByVal tagIndex As Integer, ByRef reader As BinaryReader)
        Dim x As Integer
        Dim values() As String
        Dim item As ListViewItem
        Dim stringRef As Functions.Functions.StringReference


        Dim reflexiveRef As Functions.Functions.Reflexive
        Dim reference As Integer
        Dim mask As Integer

        ' ListView.Clear removes columns as well as items.
        GetItemsListView().Clear()
        ReadStringArray(Map.Tags(tagIndex).MetaOffset, CLng(Map.Tags(tagIndex).MetaSize / 4), values, reader)
        ' Only the Halo 2 and Halo 1 layouts are scanned; any other format leaves the list empty
        ' apart from referenced-by entries.
        Select Case Map.Format
            Case Functions.Functions.HaloMapStruct.HaloFormat.Halo2
                For x = 0 To values.Length - 1
                    If GetDependencyOption().Checked Then
                        If Not GetReferencedByOption().Checked Then
                            ' A Halo 2 tag reference is two words: the group code, then the
                            ' id. An id of -1 means the reference is nulled out. A group code in
                            ' the last word has no id after it and is not listed.
                            If Map.IsTag(FormatTagId(values(x))) And x < values.Length - 1 Then
                                item = New ListViewItem
                                If CDbl(values(x + 1)) = -1 Then
                                    item.Text = FormatTagId(values(x)) & " - Nulled Out"
                                ElseIf HasTagIdentifier(values(x + 1)) Then
                                    item.Text = FormatTagId(values(x)) & " - " & Map.Tags(FindTagIndexById(values(x + 1))).Filename
                                Else
                                    item.Text = FormatTagId(values(x)) & " - Unknown Reference"
                                End If
                                ' The item stores the file offset of the group code word: with
                                ' MetaOffset &H1000 and x = 5, that is &H1014.
                                item.Tag = (x * 4) + Map.Tags(tagIndex).MetaOffset
                                GetItemsListView().Items.Add(item)
                            End If
                        End If
                    ElseIf GetLoneIdOption().Checked Then 'Stringloaded
                        ' A word counts here when it equals an existing tag id and the word
                        ' before it (three words back in Halo 1) is not a group code or does
                        ' not exist. That means the id appears outside a normal tag reference.
                        If HasTagId(CInt(values(x))) Then
                            If x < 1 OrElse Not Map.IsTag(FormatTagId(values(x - 1))) Then
                                item = New ListViewItem
                                item.Text = Map.Tags(FindTagIndexById(values(x))).TagType & " - " & Map.Tags(FindTagIndexById(values(x))).Filename
                                item.Tag = (x * 4) + Map.Tags(tagIndex).MetaOffset
                                GetItemsListView().Items.Add(item)
                            End If
                        End If
                    ElseIf GetReflexiveOption().Checked Then
                        ' A word counts as a reflexive pointer when it falls in the map-magic
                        ' range and the word before it, read as a count, is from 1 to 65534. The
                        ' nested If reads values(x - 1) only once x > 0 is known.
                        If IsInMapMagicRange(CInt(values(x))) And x > 0 Then
                            If CInt(values(x - 1)) > 0 And CInt(values(x - 1)) < 65535 Then
                                item = New ListViewItem
                                reflexiveRef = New Functions.Functions.Reflexive
                                ' Location is the file offset of the count word. Offset turns the
                                ' pointer into a file offset by subtracting the magic, and Size
                                ' stays 0.
                                reflexiveRef.Location = ((x - 1) * 4) + Map.Tags(tagIndex).MetaOffset
                                reflexiveRef.Count = CInt(values(x - 1))
                                reflexiveRef.Offset = CInt(values(x)) - Map.MapMagic
                                reflexiveRef.Size = 0
                                item.Tag = reflexiveRef
                                ' The target is intraflexive when it lands inside this tag's own
                                ' metadata, and Points To is then shown relative to the metadata
                                ' start; otherwise it is interflexive and shown as a file offset.
                                ' For example, magic &H1000, pointer &H1900, MetaOffset &H800 and
                                ' MetaSize &H200 give Offset &H900, which is inside &H800 to
                                ' &H9FF, so it is shown as 0x100.
                                If reflexiveRef.Offset >= Map.Tags(tagIndex).MetaOffset And reflexiveRef.Offset < Map.Tags(tagIndex).MetaOffset + Map.Tags(tagIndex).MetaSize Then
                                    item.Text = "Count: " & values(x - 1) & " Points To: 0x" & Hex(CInt(values(x)) - Map.MapMagic - Map.Tags(tagIndex).MetaOffset) & " At: 0x" & Hex((x - 1) * 4) & " :: Intraflexive"
                                Else
                                    item.Text = "Count: " & values(x - 1) & " Points To: 0x" & Hex(CInt(values(x)) - Map.MapMagic) & " At: 0x" & Hex((x - 1) * 4) & " :: Interflexive"
                                End If
                                GetItemsListView().Items.Add(item)
                            End If
                        End If
                    ElseIf GetStringRefOption().Checked Then
                        ' The mask is bits 8 to 15 of the first IntSplit part, so it is 0 to
                        ' 255. A word only counts as a string reference when the mask equals
                        ' the length of the indexed script string.
                        mask = (CLibrary.AdiHelpers.IntSplit(CInt(values(x)), 1) And &HFF00) >> 8
                        reference = CLibrary.AdiHelpers.IntSplit(CInt(values(x)), 2)
                        If IsValidScriptRef(reference, mask) Then
                            item = New ListViewItem
                            stringRef = New Functions.Functions.StringReference
                            ' Location is the file offset of the word, while the text shows the
                            ' offset within the tag and the script string.
                            stringRef.Location = x * 4 + Map.Tags(tagIndex).MetaOffset
                            stringRef.Mask = mask
                            stringRef.Reference = reference
                            item.Text = "0x" & Hex(x * 4) & ": " & Map.Scripts(reference)
                            item.Tag = stringRef
                            GetItemsListView().Items.Add(item)
                        End If
                    End If
                    ' DoEvents once per word keeps the window responsive through long metadata,
                    ' but it also lets other UI events run mid-scan.
                    Application.DoEvents()

                Next
            ' Halo 1 layout: the id sits three words after the group code, so the bounds use 3
            ' instead of 1. This layout has no string-reference scan.
            Case Functions.Functions.HaloMapStruct.HaloFormat.Halo1
                For x = 0 To values.Length - 1
                    If GetDependencyOption().Checked Then
                        If Not GetReferencedByOption().Checked Then
                            If Map.IsTag(FormatTagId(values(x))) And x < values.Length - 3 Then
                                item = New ListViewItem
                                If CDbl(values(x + 3)) = -1 Then
                                    item.Text = FormatTagId(values(x)) & " - Nulled Out"
                                ElseIf HasTagId(CInt(values(x + 3))) Then
                                    item.Text = FormatTagId(values(x)) & " - " & Map.Tags(FindTagIndexById(values(x + 3))).Filename
                                Else
                                    item.Text = FormatTagId(values(x)) & " - Unknown Reference"
                                End If
                                item.Tag = (x * 4) + Map.Tags(tagIndex).MetaOffset
                                GetItemsListView().Items.Add(item)
                            End If
                        End If
                    ElseIf GetLoneIdOption().Checked Then 'Stringloaded
                        If HasTagId(CInt(values(x))) Then
                            If x < 3 OrElse Not Map.IsTag(FormatTagId(values(x - 3))) Then
                                item = New ListViewItem
                                item.Text = Map.Tags(FindTagIndexById(values(x))).TagType & " - " & Map.Tags(FindTagIndexById(values(x))).Filename
                                item.Tag = (x * 4) + Map.Tags(tagIndex).MetaOffset
                                GetItemsListView().Items.Add(item)
                            End If
                        End If
                    ElseIf GetReflexiveOption().Checked Then
                        If IsInMapMagicRange(CInt(values(x))) And x > 0 Then
                            If CInt(values(x - 1)) > 0 And CInt(values(x - 1)) < 65535 Then
                                item = New ListViewItem
                                reflexiveRef = New Functions.Functions.Reflexive
                                reflexiveRef.Location = ((x - 1) * 4) + Map.Tags(tagIndex).MetaOffset
                                reflexiveRef.Count = CInt(values(x - 1))
                                reflexiveRef.Offset = CInt(values(x)) - Map.MapMagic
                                reflexiveRef.Size = 0
                                item.Tag = reflexiveRef
                                ' Points To is always shown relative to the tag's metadata start
                                ' here, with no intra or inter label.
                                item.Text = "Count: " & values(x - 1) & " Points To: 0x" & Hex(CInt(values(x)) - Map.MapMagic - Map.Tags(tagIndex).MetaOffset) & " At: 0x" & Hex((x - 1) * 4)
                                GetItemsListView().Items.Add(item)
                            End If
                        End If
                    End If
                    Application.DoEvents()

                Next
        End Select
        values = Nothing
        ' Referenced-by entries are appended after whatever the scan added, using the same reader.
        If GetReferencedByOption().Checked Then
            ListTagReferences(tagIndex, reader)
        End If
    End Sub
End Class
