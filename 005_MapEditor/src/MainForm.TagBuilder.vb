' Builds tags into the open map file by reading each tag's meta bytes and a companion ".data" text
' file, whose first two lines carry the tag's name and type in their second "|" field. The code
' then shifts header values, inserts space in the map and writes index entries, filenames and
' meta. AddTag and InsertTag add a single tag: the last entry in Map.Tags becomes the new tag, and
' a copy of that entry is pushed 16 bytes forward. BuildMap gathers a root tag and its references
' recursively into a path list, lays them out with LoadTagInfos, and writes them in a fixed order.
' Every method works on the shared Map state, so after the file is edited, LoadMap or Map.Load
' must run before offsets are read from Map.Tags again.
Imports System.IO

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Adds one tag and appends its meta at the end of the map. Map.Tags is not reloaded until the
    ''' very end, so every Map.Tags(Map.TagCount - 1) read here still gives the last entry as it was
    ''' before any edit. Returns OperationResult.Default on success.
    ''' </summary>
    Public Function AddTag(ByVal tagPath As String) As OperationResult
        Dim tagStream As FileStream = New FileStream(tagPath, FileMode.Open)
        Dim tagReader As BinaryReader = New BinaryReader(tagStream)
        ' The ".data" file must sit beside the tag file. Each of its first two lines needs at
        ' least two "|" fields, or fields(1) throws.
        Dim dataReader As StreamReader = New StreamReader(tagPath & ".data")

        Dim fields As String() = Split(dataReader.ReadLine, "|")
        Dim name As String = fields(1)
        fields = Split(dataReader.ReadLine, "|")
        Dim tagType As String = fields(1)
        dataReader.Close()
        dataReader = Nothing

        ' The +1 counts the terminating null of the filename. For example, a 30-character name
        ' needs 31 bytes, and 31 is passed to AlignTo2048.
        AdjustInt32AtOffset(Map.MapFile, 716, AlignTo2048(name.Length + 1))
        AdjustInt32AtOffset(Map.MapFile, 16, AlignTo2048(name.Length + 1))
        ' This value grows by the aligned name space plus one 16-byte index entry, less 2048. If
        ' AlignTo2048(31) gives 2048, the net change is 16.
        AdjustInt32AtOffset(Map.MapFile, 20, AlignTo2048(name.Length + 1) + 16 - 2048)
        ' Bumped by exactly one because AddTag adds exactly one entry.
        AdjustInt32AtOffset(Map.MapFile, Map.PointerToIndex + 24, 1)
        PatchBitmapOffsets(AlignTo2048(name.Length + 1))
        ' The new identifier is the old last identifier plus 65537. For example, 200000 becomes
        ' 265537, and the pushed-forward entry receives the same value further down.
        ReplaceTagIdentifier(CInt(CLng(Map.Tags(Map.TagCount - 1).Identifier) + 65537))

        ' Inserting 16 bytes at the last entry's index offset opens a slot there. The new tag
        ' takes the old offset, and the old last entry moves 16 bytes on.
        If InsertPaddingAtOffset(Map.MapFile, Map.Tags(Map.TagCount - 1).IndexOffset, 16) = OperationResult.Default Then
            'Write the minor TagInfoStruct
            Dim newTag As Functions.Functions.TagInfoStruct = Map.Tags(Map.TagCount - 1)
            newTag.Filename = name
            newTag.TagType = tagType
            ' The meta goes at the current end of file because it is appended there by
            ' AppendBytesAligned below.
            newTag.MetaOffset = Map.EndOfFile
            newTag.MetaSize = tagStream.Length
            WriteTagInfo(newTag)

            'Write the major TagInfoStruct
            Dim nextTag As Functions.Functions.TagInfoStruct = Map.Tags(Map.TagCount - 1)
            ' The moved entry keeps all other fields of the old last entry. Only its index
            ' position and identifier change.
            nextTag.IndexOffset = nextTag.IndexOffset + 16
            nextTag.Identifier = CStr(CLng(nextTag.Identifier) + 65537)
            WriteTagInfo(nextTag)

            ' Filename space is opened at the old last entry's FilenameOffset. newTag was copied
            ' from that entry, so the new name is written into this gap.
            If InsertPaddingAtOffset(Map.MapFile, Map.Tags(Map.TagCount - 1).FilenameOffset, AlignTo2048(name.Length + 1)) = OperationResult.Default Then
                ' The whole tag file is read at once. CInt limits this to files under 2 GB.
                Dim metaBytes As Byte() = tagReader.ReadBytes(CInt(tagStream.Length))
                AppendBytesAligned(Map.MapFile, metaBytes, True)

                'Now write the new filename for the tag to the map
                WriteStringAt(Map.MapFile, newTag.Filename, newTag.FilenameOffset)

                tagReader.Close()
                tagStream.Close()
                tagReader = Nothing
                tagStream = Nothing

                ' Reloads the map so that later lookups see the inserted entry. The new tag is now
                ' second to last, because the moved entry stays last.
                LoadMap(Map.MapFile, False)

                Dim mapStream As FileStream = New FileStream(Map.MapFile, FileMode.Open)
                InjectMetadata(Map.TagCount - 2, tagPath & ".data", mapStream, False, False)
                mapStream.Close()
                mapStream = Nothing

                MsgBox("Added tag: " & name & " | " & tagType & " without error.", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "Map Builder")
                Return OperationResult.Default
            End If
        End If
        ' The insert-failure paths close the streams here, without showing a message.
        tagReader.Close()
        tagStream.Close()
    End Function

    ''' <summary>
    ''' Adds one tag like AddTag, but inserts the meta at the last entry's meta offset instead of
    ''' appending it. Returns the new tag's identifier, or Nothing when the string table is not
    ''' shifted or an insert fails. BuildReferences calls it with showMessage False.
    ''' </summary>
    Public Function InsertTag(ByVal tagPath As String, Optional ByVal showMessage As Boolean = True) As String

        If IsStringTableShifted() = True Then

            ' Runs before any change to the map. The Coconuts.meta file it writes is used again at
            ' the end of this method.
            BackupTagData()

            AdjustInt32AtOffset(Map.MapFile, 20, 16)

            Dim tagStream As FileStream = New FileStream(tagPath, FileMode.Open)
            Dim tagReader As BinaryReader = New BinaryReader(tagStream)
            Dim dataReader As StreamReader = New StreamReader(tagPath & ".data")

            Dim newTag As Functions.Functions.TagInfoStruct
            Dim nextTag As Functions.Functions.TagInfoStruct

            Dim fields As String() = Split(dataReader.ReadLine, "|")
            Dim name As String
            name = fields(1)
            fields = Split(dataReader.ReadLine, "|")
            Dim tagType As String
            tagType = fields(1)
            dataReader.Close()
            dataReader = Nothing

            ' Computed from Map.Tags before any edit, so it is the old last identifier plus 65537.
            ReplaceTagIdentifier(CInt(CLng(Map.Tags(Map.TagCount - 1).Identifier) + 65537))

            ' No bytes are inserted for filenames in this method; both names are written over the
            ' bytes at the old last filename offset. For example, with a 3-character name, the old
            ' last filename lands at that offset plus 4.
            WriteStringAt(Map.MapFile, name & Chr(0), Map.Tags(Map.TagCount - 1).FilenameOffset)

            WriteStringAt(Map.MapFile, Map.Tags(Map.TagCount - 1).Filename & Chr(0), Map.Tags(Map.TagCount - 1).FilenameOffset + name.Length + 1) 'adding +1 to the offset to make up for the terminating null

            ' Offsets 708 and 368 (the names and the script strings after them) grow by the
            ' meta size plus one index entry.
            AdjustInt32AtOffset(Map.MapFile, 708, CInt(tagStream.Length + 16))
            AdjustInt32AtOffset(Map.MapFile, 368, CInt(tagStream.Length + 16))

            ' Inserting the meta at the last entry's MetaOffset puts the new meta where the old
            ' last meta began. That old meta moves forward by the tag length, which is why
            ' nextTag.MetaOffset is shifted by the same amount below.
            If InsertPaddingAtOffset(Map.MapFile, Map.Tags(Map.TagCount - 1).MetaOffset, CInt(tagStream.Length)) = OperationResult.Default Then

                WriteBytesAt(Map.MapFile, tagReader.ReadBytes(CInt(tagStream.Length)), Map.Tags(Map.TagCount - 1).MetaOffset)

                ' A 16-byte slot for the new index entry is opened the same way as in AddTag.
                If InsertPaddingAtOffset(Map.MapFile, Map.Tags(Map.TagCount - 1).IndexOffset, 16) = OperationResult.Default Then
                    newTag = Map.Tags(Map.TagCount - 1)
                    newTag.Filename = name
                    newTag.TagType = tagType
                    newTag.MetaSize = tagStream.Length

                    'Write the minor TagInfoStruct
                    WriteTagInfo(newTag)

                    nextTag = Map.Tags(Map.TagCount - 1)
                    nextTag.IndexOffset = nextTag.IndexOffset + 16
                    nextTag.Identifier = CStr(CLng(nextTag.Identifier) + 65537)
                    ' Keeps the moved entry pointing at its meta, which the earlier insert pushed
                    ' forward by tagStream.Length bytes.
                    nextTag.MetaOffset = nextTag.MetaOffset + tagStream.Length

                    'Write the major TagInfoStruct
                    WriteTagInfo(nextTag)

                    ' Bumped by one for the single added entry.
                    AdjustInt32AtOffset(Map.MapFile, Map.PointerToIndex + 24, 1)

                    tagReader.Close()
                    tagStream.Close()
                    tagReader = Nothing
                    tagStream = Nothing

                    ' An upper bound of 4 gives a five-byte zero array, which is appended with
                    ' alignment.
                    Dim padding(4) As Byte
                    AppendBytesAligned(Map.MapFile, padding, True)
                    padding = Nothing

                    LoadMap(Map.MapFile, showMessage)

                    Dim mapStream As FileStream

                    mapStream = New FileStream(Map.MapFile, FileMode.Open)
                    ' When showMessage is False, this tag's own metadata is not injected here.
                    ' BuildReferences injects it after the tag's references have been built.
                    If showMessage = True Then
                        InjectMetadata(Map.TagCount - 2, tagPath & ".data", mapStream, False, False)
                    End If

                    mapStream.Close()
                    mapStream = Nothing

                    mapStream = New FileStream(Map.MapFile, FileMode.Open)
                    ' The last entry is injected with the Coconuts.meta.data layout on every
                    ' successful call.
                    InjectMetadata(Map.TagCount - 1, Application.StartupPath & "\Data\Coconuts.meta.data", mapStream, False, False)

                    mapStream.Close()
                    mapStream = Nothing

                    If showMessage = True Then
                        MsgBox("Added tag: " & name & " | " & tagType & " without error.", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "Map Builder")
                    End If

                    ' newTag was copied from the old last entry, so the new tag carries that
                    ' entry's original identifier.
                    Return newTag.Identifier
                End If
            End If
            tagReader.Close()
            tagStream.Close()
        Else
            MsgBox("You must shift the string table (aka the string index) before adding a tag." & vbCrLf & "You may choose to do this under the 'Tools' menu.", MsgBoxStyle.Exclamation, "Map Builder")
        End If

    End Function

    ''' <summary>
    ''' Builds one tag and, recursively, everything it references, skipping the types bitm, snd!,
    ''' mode and PMOD. InsertTag reloads the map before ProcessReferences runs, so FindTagIndex can
    ''' see this tag when a reference leads back to it. The return value is never set.
    ''' </summary>
    Public Function BuildReferences(ByVal tagPath As String) As Object

        If IsStringTableShifted() = True Then

            Dim dataReader As New StreamReader(tagPath & ".data")

            'Grab the current tag's name from its data file.
            Dim fields() As String = Split(dataReader.ReadLine, "|")
            Dim name As String = fields(1)

            'Grab the current tag's type from its data file.
            fields = Split(dataReader.ReadLine, "|")
            Dim tagType As String = fields(1)
            dataReader.Close()
            dataReader = Nothing

            If tagType = "bitm" Or tagType = "snd!" Or tagType = "mode" Or tagType = "PMOD" Then
                'Skip
            Else
                ' A tag already present in the map, matched by type and name, is not inserted
                ' again.
                If FindTagIndex(tagType, name) = -1 Then
                    InsertTag(tagPath, False)
                    ProcessReferences(tagPath)
                    LoadMap(Map.MapFile, False)
                    Dim mapStream As New FileStream(Map.MapFile, FileMode.Open)
                    ' The index is looked up again after the reload, because nested inserts during
                    ' ProcessReferences change the positions.
                    InjectMetadata(FindTagIndex(tagType, name), tagPath & ".data", mapStream, True, False)
                    mapStream.Close()
                    mapStream = Nothing
                End If
            End If
        Else
            MsgBox("Shift the string table before recursive building. >_<", MsgBoxStyle.Exclamation, "Recursive Builder")
        End If

    End Function

    ''' <summary>
    ''' Skips the name and type lines, then walks the remaining lines until one has an empty first
    ''' field. At end of file, ReadLine gives Nothing and Split returns a single empty field, so the
    ''' loop stops there as well. The return value is never set.
    ''' </summary>
    Public Function ProcessReferences(ByVal tagPath As String) As Boolean

        Dim dataReader As New StreamReader(tagPath & ".data")
        Dim fields As String()

        fields = Split(dataReader.ReadLine, "|")

        fields = Split(dataReader.ReadLine, "|")

        fields = Split(dataReader.ReadLine, "|")

        Do While fields(0) <> ""

            Select Case fields(0)
                Case "TagReference"
                    ' The fifth field of a TagReference line is the referenced tag's path, and it
                    ' is built recursively through BuildReferences.
                    BuildReferences(fields(4))
            End Select

            fields = Split(dataReader.ReadLine, "|")

        Loop

        dataReader.Close()
        dataReader = Nothing

    End Function

    ''' <summary>
    ''' Works in two passes over the same reference tree. The first pass imports bitmap folders; the
    ''' second collects paths again and writes the tags. In the second pass, the order matters:
    ''' header counts, filename space, filenames, meta space, meta, a reload, reference updates,
    ''' index entries, and finally the file size.
    ''' </summary>
    Public Sub BuildMap(ByVal tagPath As String)

        Dim buildRawFiles As Boolean = MsgBox("Build Unsupported Raw Files?", MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Compiler") = MsgBoxResult.Yes
        Dim buildStringReferences As Boolean = MsgBox("Build String References?", MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Compiler") = MsgBoxResult.Yes

        Dim tags As Functions.Functions.TagInfoStruct()
        Dim twoolFormat As Boolean = CBool(IIf(_isInitialized, False, MsgBox("Are the tags being built of twool format?", MsgBoxStyle.YesNo, "Format") = MsgBoxResult.Yes))
        ' Slot 0 holds the root tag, so collection starts at count 1 and a reference back to
        ' the root is not collected again.
        Dim paths(1) As String
        Dim count As Integer = 1
        paths(0) = tagPath
        If twoolFormat = True Then
            CollectTagReferences(tagPath, paths, count, buildRawFiles)
        Else
            CollectInterflexiveReferences(tagPath, paths, count, buildRawFiles)
        End If

        ' LoadTagInfos reads the Coconuts.meta that this writes.
        BackupTagData()

        ' LoadTagInfos adds a Coconuts placeholder entry and increments count. That is why count
        ' is reset before the second pass.
        tags = LoadTagInfos(paths, count, False)

        ProcessBitmapTags(tags, paths, count)
        count = 1
        paths = Nothing
        tags = Nothing

        'Build the requested tag
        Dim buildPaths(1) As String
        count = 1
        buildPaths(0) = tagPath
        If twoolFormat = True Then
            CollectTagReferences(tagPath, buildPaths, count, buildRawFiles)
        Else
            CollectInterflexiveReferences(tagPath, buildPaths, count, buildRawFiles)
        End If
        ' count here covers the root and its collected references, before the placeholder is
        ' added.
        AdjustInt32AtOffset(Map.MapFile, Map.PointerToIndex + 24, count)
        ' After this call, count includes the placeholder, which is the last element. Its
        ' identifier is the first identifier plus 65537 times (count - 1). For example, with 3
        ' tags plus the placeholder, that is the first identifier plus 196611.
        tags = LoadTagInfos(buildPaths, count, False)
        ReplaceTagIdentifier(CInt(tags(count - 1).Identifier))
        WriteFilenameTable(tags, count)
        WriteFilenames(tags, count)
        ReserveMetaSpace(tags, count)
        WriteTagMetadata(tags, count)
        ' Map.Load runs after the meta is written so that UpdateTagReferences works on fresh map
        ' data.
        Map.Load()
        UpdateTagReferences(tags, count, False, buildStringReferences)
        WriteTagEntries(tags, count)
        UpdateFileSize()

        buildPaths = Nothing
        tags = Nothing

    End Sub

    ''' <summary>
    ''' Collects referenced tag paths depth-first for the twool format. Each new path is appended to
    ''' paths, and count is increased by one. A reference is skipped if the map already holds that
    ''' filename or if the path is already in paths. The skip check also keeps reference cycles from
    ''' recursing forever.
    ''' </summary>
    Public Sub CollectTagReferences(ByVal tagPath As String, ByRef paths() As String, ByRef count As Integer, Optional ByVal includeAll As Boolean = False)

        Dim folder As String = Nothing
        Dim reader As New StreamReader(tagPath & ".data")

        Dim fields() As String

        Do
            fields = Split(reader.ReadLine, "|")

            Select Case fields(0)

                Case "Filename"

                    ' folder is the part of tagPath before the last occurrence of the filename.
                    ' For example, "C:\tags\weapons\gun[weap].meta" with the filename
                    ' "weapons\gun" gives "C:\tags\". If the filename does not occur in tagPath,
                    ' LastIndexOf gives -1 and Substring throws.
                    folder = tagPath.Substring(0, tagPath.LastIndexOf(fields(1)))

                Case "TagReference"

                    ' Unless includeAll is set, references of type mod2, snd! or mode are never
                    ' collected.
                    If includeAll = False Then
                        Select Case fields(3)
                            Case "mod2", "snd!", "mode"
                                GoTo NextLine
                        End Select
                    End If

                    'Check to see if the tag's been added already to the index
                    For i As Integer = 0 To Map.TagCount - 1
                        If Map.Tags(i).Filename = fields(2) Then
                            GoTo NextLine
                        End If
                    Next

                    For j As Integer = 0 To count - 1
                        If folder & fields(2) & "[" & fields(3) & "].meta" = paths(j) Then
                            GoTo NextLine
                        End If
                    Next

                    ' Grows paths by exactly one slot, for index count.
                    ReDim Preserve paths(count)

                    paths(count) = folder & fields(2) & "[" & fields(3) & "].meta"
                    count = count + 1
                    CollectTagReferences(folder & fields(2) & "[" & fields(3) & "].meta", paths, count, includeAll)

            End Select
' The GoTo targets jump straight to the loop test. At end of file, Split(Nothing) yields an empty
' first field, which ends the loop.
NextLine:
        Loop While fields(0) <> ""

        reader.Close()
        reader = Nothing

    End Sub

    ''' <summary>
    ''' Collects paths from TagReference and Interflexive lines after the name and type lines.
    ''' fields(4) is the path. The stored copy has runs of two to five backslashes collapsed to one;
    ''' for example, "a\\\\b" becomes "a\b". The replacements run from the longest run to the
    ''' shortest so that each run ends as a single backslash.
    ''' </summary>
    Public Sub CollectInterflexiveReferences(ByVal tagPath As String, ByRef paths() As String, ByRef count As Integer, Optional ByVal includeAll As Boolean = False)

        Dim reader As New StreamReader(tagPath & ".data")
        reader.ReadLine()
        reader.ReadLine()
        Dim fields() As String = Split(reader.ReadLine, "|")

        Do While fields(0) <> ""

            Select Case fields(0)

                Case "TagReference", "Interflexive"

                    'Check to see if the tag has been added (paths holds the collapsed form)
                    For i As Integer = 0 To count - 1
                        If paths(i) = Replace(Replace(Replace(Replace(fields(4), "\\\\\", "\"), "\\\\", "\"), "\\\", "\"), "\\", "\") Then
                            GoTo NextLine
                        End If
                    Next

                    ' For a TagReference line, the map is checked by fields(2). For an
                    ' Interflexive line, it is checked by fields(5).
                    For j As Integer = 0 To Map.TagCount - 1
                        If fields(0) = "TagReference" Then
                            If Map.Tags(j).Filename = fields(2) Then
                                GoTo NextLine
                            End If
                        Else
                            If Map.Tags(j).Filename = fields(5) Then
                                GoTo NextLine
                            End If
                        End If
                    Next

                    'Make sure the tag does not reference itself
                    If (Replace(Replace(Replace(Replace(tagPath, "\\\\\", "\"), "\\\\", "\"), "\\\", "\"), "\\", "\") <> Replace(Replace(Replace(Replace(fields(4), "\\\\\", "\"), "\\\\", "\"), "\\\", "\"), "\\", "\")) Then

                        ' With includeAll set, no type filter applies. Otherwise mod2, snd!, mode
                        ' and PMOD are skipped. This filter runs after the duplicate checks.
                        If includeAll = True Then

                        Else
                            Select Case fields(3)
                                Case "mod2", "snd!", "mode", "PMOD"
                                    GoTo NextLine
                            End Select
                        End If

                        ' Leaves one spare slot beyond the entry written next.
                        ReDim Preserve paths(count + 1)

                        paths(count) = Replace(Replace(Replace(Replace(fields(4), "\\\\\", "\"), "\\\\", "\"), "\\\", "\"), "\\", "\")
                        count = count + 1
                        ' The recursion opens the uncollapsed path with ".data" appended.
                        CollectInterflexiveReferences(fields(4), paths, count, includeAll)

                    End If

            End Select
NextLine:
            fields = Split(reader.ReadLine, "|")
        Loop

        reader.Close()
        reader = Nothing

    End Sub

    ''' <summary>
    ''' tags and paths are parallel arrays indexed alike. Only bitm entries cause a folder import.
    ''' </summary>
    Public Sub ProcessBitmapTags(ByVal tags() As Functions.Functions.TagInfoStruct, ByVal paths() As String, ByVal count As Integer)

        Dim i As Integer
        For i = 0 To count - 1
            Select Case tags(i).TagType
                Case "bitm"
                    ImportMapFolder(paths(i))
            End Select
        Next
    End Sub

    Public Sub ProcessModelTags(ByVal tags() As Functions.Functions.TagInfoStruct, ByVal paths() As String, ByVal count As Integer)

        Dim i As Integer
        For i = 0 To count - 1
            Select Case tags(i).TagType
                Case "mode"
                    ' Each model is injected only after the user confirms.
                    If MsgBox("Add model " & tags(i).Filename & "?", MsgBoxStyle.YesNo, "Add Model?") = vbYes Then
                        InjectModels(paths(i))
                    End If
            End Select
        Next
    End Sub

    Public Sub ProcessJmadTags(ByVal tags() As Functions.Functions.TagInfoStruct, ByVal paths() As String, ByVal count As Integer)

        Dim i As Integer
        For i = 0 To count - 1
            Select Case tags(i).TagType
                Case "jmad"
                    RebuildMapFromFolder(paths(i))
            End Select
        Next
    End Sub

    Public Sub WriteTagEntries(ByVal tags() As Functions.Functions.TagInfoStruct, ByVal count As Integer)
        ' With count 4, both header values grow by 48.
        AdjustInt32AtOffset(Map.MapFile, 24, (count - 1) * 16)
        AdjustInt32AtOffset(Map.MapFile, 28, (count - 1) * 16)
        Dim i As Integer
        For i = 0 To count - 1
            WriteTagInfo(tags(i))
        Next
    End Sub

    Public Sub WriteTagMetadata(ByVal tags() As Functions.Functions.TagInfoStruct, ByVal count As Integer)
        Dim i As Integer
        For i = 0 To count - 1
            ' BuildID holds the tag's source meta path, as set in LoadTagInfos. The space at
            ' MetaOffset must already have been reserved by ReserveMetaSpace.
            Dim metaStream As New FileStream(tags(i).BuildID, FileMode.Open)
            Dim metaReader As New BinaryReader(metaStream)
            WriteBytesAt(Map.MapFile, metaReader.ReadBytes(CInt(metaStream.Length)), tags(i).MetaOffset)
            metaReader.Close()
            metaStream.Close()
            metaReader = Nothing
            metaStream = Nothing
        Next

    End Sub

    Public Sub WriteFilenameTable(ByVal tags() As Functions.Functions.TagInfoStruct, ByVal count As Integer)
        Dim total As Integer = 0
        Dim i As Integer
        For i = 0 To count - 1
            ' Each name counts its length plus a terminating null. For example, names of 10 and 20
            ' characters give 32 before alignment.
            total = total + (tags(i).Filename.Length + 1)
        Next
        total = AlignTo2048(total)
        AdjustInt32AtOffset(Map.MapFile, 368, total)
        InsertPaddingAtOffset(Map.MapFile, Map.ScriptRefOffset, total)

    End Sub

    Public Sub WriteFilenames(ByVal tags() As Functions.Functions.TagInfoStruct, ByVal count As Integer)
        Dim i As Integer
        For i = 0 To count - 1
            WriteStringAt(Map.MapFile, tags(i).Filename & Chr(0), tags(i).FilenameOffset)
        Next

    End Sub

    Public Sub ReserveMetaSpace(ByVal tags() As Functions.Functions.TagInfoStruct, ByVal count As Integer)
        Dim total As Integer = 0
        Dim i As Integer
        ' The upper bound count - 2 leaves out the last entry, which is the placeholder added by
        ' LoadTagInfos. For example, sizes of 1000 and 500 plus the placeholder give a total of
        ' 1500.
        For i = 0 To count - 2
            total = CInt(total + tags(i).MetaSize)
        Next
        AdjustInt32AtOffset(Map.MapFile, 8, total)
        AdjustInt32AtOffset(Map.MapFile, 24, total)
        AdjustInt32AtOffset(Map.MapFile, 28, total)
        AdjustInt32AtOffset(Map.MapFile, 368, total)
        AdjustInt32AtOffset(Map.MapFile, 708, total)
        ' The space is opened at the old last entry's meta offset, where LoadTagInfos placed the
        ' first built tag.
        If InsertPaddingAtOffset(Map.MapFile, Map.Tags(Map.TagCount - 1).MetaOffset, total) <> OperationResult.Default Then
            MsgBox("An error occured while attempting to make space in your map, you should check to see if you have run out of disk space.", MsgBoxStyle.Critical, "Uh-oh.")
            Exit Sub
        End If
    End Sub

    Public Sub ReserveIndexSpace(ByVal count As Integer)
        AdjustInt32AtOffset(Map.MapFile, 8, (count - 1) * 16)
        AdjustInt32AtOffset(Map.MapFile, 708, (count - 1) * 16)
        ' Opens (count - 1) 16-byte index slots at the old last entry's index offset.
        If InsertPaddingAtOffset(Map.MapFile, Map.Tags(Map.TagCount - 1).IndexOffset, (count - 1) * 16) <> OperationResult.Default Then
            MsgBox("An error occured while attempting to make space in your map, you should check to see if you have run out of disk space.", MsgBoxStyle.Critical, "Fuck.")
            Exit Sub
        End If
    End Sub

    Public Sub UpdateFileSize()
        Dim mapStream As New FileStream(Map.MapFile, FileMode.Open)
        Dim writer As New BinaryWriter(mapStream)
        writer.BaseStream.Seek(8, SeekOrigin.Begin)
        ' The aligned length is written at offset 8, and the file is then resized to that same
        ' length so the two agree.
        writer.Write(AlignTo2048(CInt(mapStream.Length)))
        mapStream.SetLength(AlignTo2048(CInt(mapStream.Length)))
        writer.Close()
        mapStream.Close()
        writer = Nothing
        mapStream = Nothing
    End Sub

    ''' <summary>
    ''' Writes a zero byte at the end of the last script and then the new script's characters,
    ''' records the new script's offset and text, and stores the new count at offset 356. The stream
    ''' position is restored before returning. For example, a last script at 5000 with length 7
    ''' gives a zero at 5007 and the new script at 5008.
    ''' </summary>
    Public Function AppendScript(ByVal script As String, ByRef writer As System.IO.BinaryWriter) As Short 'Returns the index of the last script in the array
        Dim scriptEnd As Integer = CInt(Map.ScriptOffsets(Map.ScriptRefCount - 1) + Map.Scripts(Map.ScriptRefCount - 1).Length)
        Dim position As Integer = CInt(writer.BaseStream.Position)
        writer.BaseStream.Seek(scriptEnd, SeekOrigin.Begin)
        writer.Write(CByte(0))
        Dim i As Integer
        For i = 0 To script.Length - 1
            writer.Write(script(i))
        Next
        ' Grows each array by one slot, which matches ScriptRefCount only while the arrays hold
        ' exactly ScriptRefCount items.
        ReDim Preserve Map.Scripts(Map.Scripts.Length)
        Map.Scripts(Map.ScriptRefCount) = script
        ReDim Preserve Map.ScriptOffsets(Map.ScriptOffsets.Length)
        Map.ScriptOffsets(Map.ScriptRefCount) = scriptEnd + 1
        Map.ScriptRefCount = Map.ScriptRefCount + 1
        writer.BaseStream.Seek(356, SeekOrigin.Begin)
        writer.Write(Map.ScriptRefCount)
        writer.BaseStream.Seek(position, SeekOrigin.Begin)
        Return CShort(Map.ScriptRefCount - 1)
    End Function

    ''' <summary>
    ''' Returns the identifier of the first entry matching both name and type, or Nothing if no
    ''' entry matches.
    ''' </summary>
    Public Function FindIdentifier(ByVal name As String, ByVal tagType As String, ByRef tags() As Functions.Functions.TagInfoStruct, ByVal count As Integer) As String
        Dim i As Integer
        For i = 0 To count - 1
            If name = tags(i).Filename And tagType = tags(i).TagType Then
                Return tags(i).Identifier
            End If
        Next
    End Function

    ''' <summary>
    ''' Lays the given tags out one after another, starting at the old last map entry's index,
    ''' filename and meta offsets. The tags array gets count + 1 slots so that a Coconuts
    ''' placeholder can follow the built tags, and count is incremented to include it. Tag i sits at
    ''' the first index offset plus 16·i, and its identifier is the first identifier plus 65537·i.
    ''' </summary>
    Public Function LoadTagInfos(ByVal paths() As String, ByRef count As Integer, Optional ByVal keepMetaOffset As Boolean = False) As Functions.Functions.TagInfoStruct()
        Dim tags(count) As Functions.Functions.TagInfoStruct
        Dim i As Integer
        For i = 0 To count - 1

            'Open the current tag's data file
            Dim dataReader As New StreamReader(paths(i) & ".data")
            Dim metaStream As New FileStream(paths(i), FileMode.Open)
            tags(i).Filename = Split(dataReader.ReadLine, "|")(1)
            tags(i).TagType = Split(dataReader.ReadLine, "|")(1)
            tags(i).MetaSize = metaStream.Length
            tags(i).BuildID = paths(i)
            tags(i).IndexOffset = Map.Tags(Map.TagCount - 1).IndexOffset + 16 * i

            If i = 0 Then
                tags(i).FilenameOffset = Map.Tags(Map.TagCount - 1).FilenameOffset
            Else
                ' Each filename follows the previous one plus its null. For example, offset F with
                ' a 5-character name puts the next name at F + 6.
                tags(i).FilenameOffset = tags(i - 1).FilenameOffset + tags(i - 1).Filename.Length + 1
            End If

            ' Either branch gives the first tag the old last entry's MetaOffset.
            If i = 0 And keepMetaOffset = True Then
                tags(i).MetaOffset = Map.Tags(Map.TagCount - 1).MetaOffset
            ElseIf i = 0 Then
                tags(i).MetaOffset = Map.Tags(Map.TagCount - 1).MetaOffset
            Else
                tags(i).MetaOffset = tags(i - 1).MetaOffset + tags(i - 1).MetaSize
            End If
            If i = 0 Then
                tags(i).Identifier = Map.Tags(Map.TagCount - 1).Identifier
            Else
                tags(i).Identifier = CStr(CLng(tags(i - 1).Identifier) + 65537)
            End If

            metaStream.Close()
            dataReader.Close()
            metaStream = Nothing
            dataReader = Nothing
        Next

        'Append the Coconuts.meta placeholder tag after the built tags
        tags(count).Filename = "i've got a lovely bunch of coconuts"
        tags(count).TagType = "ugh!"
        tags(count).BuildID = Application.StartupPath & "\Data\Coconuts.meta"
        tags(count).MetaSize = FileLen(Application.StartupPath & "\Data\Coconuts.meta")
        ' The placeholder follows the last built tag in every sequence: filename, meta, identifier
        ' and index.
        tags(count).FilenameOffset = tags(count - 1).FilenameOffset + tags(count - 1).Filename.Length + 1

        tags(count).MetaOffset = tags(count - 1).MetaOffset + tags(count - 1).MetaSize
        tags(count).Identifier = CStr(CLng(tags(count - 1).Identifier) + 65537)
        tags(count).IndexOffset = tags(count - 1).IndexOffset + 16

        count += 1
        Return tags
    End Function
End Class
