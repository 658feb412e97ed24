' Moves tag metadata between a map file and loose files, and patches the map file in place.
' DumpTagMetadata writes a tag's meta words to a .meta file and a pipe-separated .data side file
' that lists reflexive pointers, tag references and string references, and it recurses into
' referenced tags. WriteMetadataToMap copies such a .meta file back over a tag's meta region and
' passes the matching .data file to InjectMetadata. The button handlers open the map, run these
' routines and close it again. The other routines each open Map.MapFile with FileMode.Open, seek
' to a position, overwrite words or byte ranges and close the file, so they rely on the Map fields
' matching the file as it is on disk when called.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Variables "

#End Region

#Region " Methods "

#Region " Functions "

#Region " Reading "

    ''' <summary>
    ''' Reads the specified tag's metadata and optionally gets its dependencies (metadata too).
    ''' </summary>
    ''' <param name="tagIndex">The tag to read.</param>
    ''' <param name="folder">The directory to read to.</param>
    ''' <param name="reader">The reader for the map file.</param>
    ''' <param name="getDependencies">Determines whether or not we should get the tag's dependencies.</param>
    Public Sub DumpTagMetadata(ByVal tagIndex As Integer, ByVal folder As String, ByRef reader As System.IO.BinaryReader, Optional ByVal getDependencies As Boolean = False)
        'Variables
        Dim words() As String
        Dim metaWriter As IO.BinaryWriter
        Dim tagInfos() As Functions.Functions.TagInfoStruct
        Dim metaPath As String
        Dim reflexives() As Functions.Functions.Reflexive
        Dim dataWriter As IO.StreamWriter
        Dim tagId As Long
        Dim value As Integer
        Dim pointerOffset As Long
        Dim previousValue As Integer
        Dim writeIndex, wordIndex, scriptLength, scriptIndex As Integer
        Dim bitmapError, animationError As Exception

        folder &= "\"

        'Make sure we're not getting the last tag's data - results in overflow
        If tagIndex = Map.TagCount - 1 Then Exit Sub

        ' Builds folder + directory part + "\" + last path part + "[type].meta", which equals
        ' folder + Filename + "[type].meta"; e.g. "weapons\rifle\rifle" of type "weap" under
        ' "C:\out\" gives "C:\out\weapons\rifle\rifle[weap].meta". A Filename with no backslash
        ' makes LastIndexOf return -1, and Substring(0, -1) throws.
        metaPath = folder & Map.Tags(tagIndex).Filename.Substring(0, Map.Tags(tagIndex).Filename.LastIndexOf("\")) & "\" & Map.Tags(tagIndex).Filename.Split("\"c)(Map.Tags(tagIndex).Filename.Split("\"c).Length - 1) & "[" & Map.Tags(tagIndex).TagType & "].meta"

        'Only write tags whose path stays inside the chosen folder
        If Not Me.IsPathInsideFolder(folder, metaPath) Then Exit Sub

        'Make the directory structure necessary.
        If Not IO.Directory.Exists(folder & Map.Tags(tagIndex).Filename.Substring(0, Map.Tags(tagIndex).Filename.LastIndexOf("\"))) Then IO.Directory.CreateDirectory(folder & Map.Tags(tagIndex).Filename.Substring(0, Map.Tags(tagIndex).Filename.LastIndexOf("\")))

        'Dump metadata to file
        Me.ReadStringArray(Map.Tags(tagIndex).MetaOffset, Map.Tags(tagIndex).MetaSize / 4, words, reader)
        metaWriter = New IO.BinaryWriter(New IO.FileStream(metaPath, IO.FileMode.Create))
        dataWriter = New IO.StreamWriter(metaPath & ".data")
        dataWriter.AutoFlush = True
        ' Doubled backslashes are collapsed only in the path recorded here, not in the file
        ' actually written.
        dataWriter.WriteLine("Filename|" & Map.Tags(tagIndex).Filename & "|" & Replace(metaPath, "\\", "\"))
        ' A tag type of four Chr(255) characters is recorded as the text "null", and
        ' InjectMetadataClick later puts that text into the type box as it is.
        dataWriter.WriteLine("TagType|" & IIf(Map.Tags(tagIndex).TagType = (Chr(255) & Chr(255) & Chr(255) & Chr(255)), "null", Map.Tags(tagIndex).TagType))

        'Setup an array for metadata getting.
        ReDim tagInfos(0)
        ReDim reflexives(-1)
        tagInfos(0).MetaOffset = 0
        tagInfos(0).MetaSize = Map.Tags(tagIndex).MetaSize
        tagInfos(0).Filename = Map.Tags(tagIndex).Filename
        tagInfos(0).TagType = Map.Tags(tagIndex).TagType

        'Write metadata to file
        For writeIndex = 0 To words.Length - 1
            ' Each word is written as a 4-byte Int32, so the .meta file holds the words that were
            ' read and nothing else, in the same order.
            metaWriter.Write(CInt(words(writeIndex)))
        Next

        ' The explicit length check makes this run like 0 To words.Length - 1, so an empty array
        ' writes no entries.
        For wordIndex = 0 To Integer.MaxValue
            If wordIndex >= words.Length Then Exit For

            value = CInt(words(wordIndex))
            ' These three values are never treated as a pointer, tag id or string reference, so
            ' such words produce no .data line.
            If (value = 0) Or (value = -1) Or (value = &HCACACACA) Then Continue For

            ' Subtracting Map.MapMagic turns the word into a file offset that can be compared with
            ' MetaOffset; e.g. a MapMagic of &H40000000 and a word of &H40001200 give &H1200.
            pointerOffset = value - Map.MapMagic
            If Me.IsInMapMagicRange(value) Then
                'Pointer or reflexive
                If pointerOffset - Map.Tags(tagIndex).MetaOffset < Map.Tags(tagIndex).MetaSize And pointerOffset - Map.Tags(tagIndex).MetaOffset > 0 Then
                    ' Reflexive lines are only written for non-sbsp tags, and only when the target
                    ' falls strictly after the meta start and before its end.
                    If Map.Tags(tagIndex).TagType <> "sbsp" Then
                        ' Each Reflexive line holds the word's byte offset in the meta, the
                        ' target's offset relative to the meta start, and the word before it
                        ' (0 for the first word).
                        If (pointerOffset >= Map.Tags(tagIndex).MetaOffset And pointerOffset <= Map.Tags(tagIndex).MetaOffset + Map.Tags(tagIndex).MetaSize) Then dataWriter.WriteLine("Reflexive|" & (wordIndex * 4) & "|" & (pointerOffset - Map.Tags(tagIndex).MetaOffset) & "|" & If(wordIndex >= 1, words(wordIndex - 1), 0))
                    End If
                End If
            ElseIf Me.HasTagIdentifier(words(wordIndex)) Then
                previousValue = If(wordIndex >= 1, words(wordIndex - 1), 0)
                ' The tag-reference branch is taken only when the word is not in the MapMagic
                ' range, so one word is never recorded as both a pointer and a tag id.
                tagId = CLng(words(wordIndex))
                ' The TagReference line holds the word's byte offset, the referenced tag's
                ' filename and type, and the .meta path that a dump of that tag would use under
                ' this folder.
                dataWriter.WriteLine("TagReference|" & (wordIndex * 4) & "|" & Map.Tags(CInt(Me.FindTagIndexById(CInt(tagId)))).Filename & "|" & Map.Tags(CInt(Me.FindTagIndexById(CInt(tagId)))).TagType & "|" & folder & Map.Tags(CInt(Me.FindTagIndexById(CInt(words(wordIndex))))).Filename & "[" & Map.Tags(CInt(Me.FindTagIndexById(CInt(words(wordIndex))))).TagType & "].meta")

                'Begin recursion, get a tag, if it doesn't exist in the directory
                If Not IO.File.Exists(folder & Map.Tags(CInt(Me.FindTagIndexById(CInt(words(wordIndex))))).Filename & "[" & Map.Tags(CInt(Me.FindTagIndexById(CInt(words(wordIndex))))).TagType & "].meta") Then
                    ' This recursion runs whatever getDependencies is set to; that flag only
                    ' controls the export step after the scan. Because reader is ByRef, a nested
                    ' call that closes and reopens it leaves this loop holding the new reader.
                    Me.DumpTagMetadata(CInt(Me.FindTagIndexById(CInt(words(wordIndex)))), folder, reader, getDependencies)
                End If
            Else
                ' The length is bits 8 to 15 of the first IntSplit part; for example, a part
                ' of &H0A00 gives 10.
                scriptLength = (CLibrary.AdiHelpers.IntSplit(CInt(words(wordIndex)), 1) And &HFF00) >> 8
                ' The second IntSplit part is used as the index into Map.Scripts, and
                ' IsValidScriptRef must accept it, together with the length, before any line is
                ' written.
                scriptIndex = CLibrary.AdiHelpers.IntSplit(CInt(words(wordIndex)), 2)
                If Me.IsValidScriptRef(scriptIndex, scriptLength) Then dataWriter.WriteLine("StringReference|" & (wordIndex * 4) & "|" & Map.Scripts(scriptIndex) & "|" & scriptLength)
            End If
        Next
        ' Both writers are closed before the export step below, so the .meta and .data files are
        ' complete and unlocked before any export routine runs.
        metaWriter.Close()
        metaWriter = Nothing
        dataWriter.Close()
        dataWriter = Nothing
        words = Nothing
        Erase words

        'If I need to get dependencies, read the meta and get them here.
        If getDependencies Then
            ' Exports run only for the four listed types, and only when the map format is Trial;
            ' any other type or format does nothing here.
            Select Case Map.Tags(tagIndex).TagType
                Case "mode"
                    Select Case Map.Format
                        Case Functions.Functions.HaloMapStruct.HaloFormat.Trial
                            ' Each export branch closes the map reader before loading and
                            ' exporting, then opens a new reader on Map.MapFile; because reader is
                            ' ByRef, the caller also gets the new reader.
                            reader.Close()
                            reader = Nothing
                            ' Any exception from loading or exporting the model is swallowed, and
                            ' the reader is reopened below either way.
                            Try
                                Me.LoadModelTable(tagIndex)
                                If Not IO.Directory.Exists(folder & "\" & Map.Tags(tagIndex).Filename & "[mode]") Then IO.Directory.CreateDirectory(folder & "\" & Map.Tags(tagIndex).Filename & "[mode]")
                                Me.ExportModels(folder & "\" & Map.Tags(tagIndex).Filename & "[mode]")
                            Catch
                            End Try
                            reader = New IO.BinaryReader(New IO.FileStream(Map.MapFile, IO.FileMode.Open))
                    End Select
                Case "bitm"
                    Select Case Map.Format
                        Case Functions.Functions.HaloMapStruct.HaloFormat.Trial
                            reader.Close()
                            reader = Nothing
                            ' LoadBitmaps is outside the Try, so a failure there propagates with
                            ' reader still Nothing; only ExportBitmaps errors are swallowed.
                            Me.LoadBitmaps(tagIndex, False)
                            Try
                                Me.ExportBitmaps(folder & "\" & Map.Tags(tagIndex).Filename & "[bitm].meta", False)
                            Catch bitmapError
                            End Try
                            reader = New IO.BinaryReader(New IO.FileStream(Map.MapFile, IO.FileMode.Open))
                    End Select
                Case "snd!"
                    Select Case Map.Format
                        Case Functions.Functions.HaloMapStruct.HaloFormat.Trial
                            reader.Close()
                            reader = Nothing
                            ' This branch has no Try, so an exception from LoadMapInfo or
                            ' ExportSound propagates and leaves reader set to Nothing for the
                            ' caller.
                            Me.LoadMapInfo(tagIndex, False)
                            ' The sound goes to Filename + ".wav" under the folder, not to a
                            ' .meta-style name.
                            Me.ExportSound(folder & "\" & Map.Tags(tagIndex).Filename & ".wav", True)
                            reader = New IO.BinaryReader(New IO.FileStream(Map.MapFile, IO.FileMode.Open))
                    End Select
                Case "jmad"
                    Select Case Map.Format
                        Case Functions.Functions.HaloMapStruct.HaloFormat.Trial
                            reader.Close()
                            reader = Nothing
                            ' As with bitmaps, only the export call is protected; a failure in
                            ' LoadAnimationTable propagates.
                            Me.LoadAnimationTable(tagIndex)
                            Try
                                Me.ExportAnimations(folder & "\" & Map.Tags(tagIndex).Filename & "[jmad].meta", False)
                            Catch animationError
                            End Try
                            reader = New IO.BinaryReader(New IO.FileStream(Map.MapFile, IO.FileMode.Open))
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reports whether path resolves to a location under folder, so a tag name containing ".."
    ''' segments cannot send a dump outside it.
    ''' </summary>
    Private Function IsPathInsideFolder(ByVal folder As String, ByVal path As String) As Boolean
        Dim basePath As String = IO.Path.GetFullPath(folder)
        ' The trailing separator stops a sibling folder from matching by prefix; e.g. base
        ' "C:\out\" does not match "C:\out2\x.meta", whereas "C:\out" would.
        If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then basePath &= IO.Path.DirectorySeparatorChar
        ' Both sides go through GetFullPath, so relative segments are resolved before the
        ' case-insensitive prefix test.
        Return IO.Path.GetFullPath(path).StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub SaveMetadataClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveMeta.Click
        Dim mapStream As IO.FileStream, reader As IO.BinaryReader
        mapStream = New IO.FileStream(Map.MapFile, IO.FileMode.Open)
        reader = New IO.BinaryReader(mapStream)

        ' The recursive option dumps into a chosen folder and exports Trial-format dependencies;
        ' otherwise a single tag is saved to one chosen file.
        If GetRecursiveCheckBox().Checked Then
            GetFolderDialog().ShowNewFolderButton = True
            If GetFolderDialog().ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim startTime, finishTime As Date, elapsed As TimeSpan
                startTime = System.DateTime.Now
                Me.DumpTagMetadata(SelectedTagIndex, GetFolderDialog().SelectedPath, reader, True)
                finishTime = System.DateTime.Now
                elapsed = finishTime - startTime
                MsgBox("Start time: " & startTime.ToString & vbCrLf & "Finish time: " & finishTime.ToString & vbCrLf & "Time taken: " & elapsed.ToString, MsgBoxStyle.Information, "Save Metadata")
            End If
        Else
            ' The suggested name is the last path part plus the type in brackets, with "<fx>"
            ' replaced by "_fx_"; e.g. "effects\sparks" of type "<fx>" gives "sparks[_fx_].meta".
            GetSaveDialog().FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1) & "[" & Replace(Map.Tags(SelectedTagIndex).TagType, "<fx>", "_fx_") & "].meta"
            GetSaveDialog().Filter = "Binary Metadata|*.meta|All Files|*.*"
            GetSaveDialog().Title = "Save to which file?"
            If GetSaveDialog().ShowDialog() = Windows.Forms.DialogResult.OK Then
                Me.ExportTagData(SelectedTagIndex, GetSaveDialog().FileName, reader, False)
                MsgBox("Complete!", MsgBoxStyle.Information, "Save Metadata")
            End If
        End If


        reader.Close()
        ' mapStream is the stream opened here, and it is closed even if the dump replaced reader
        ' with one on a different stream.
        mapStream.Close()

        reader = Nothing
        mapStream = Nothing
    End Sub


    Private Sub InjectMetadataClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnInjectMeta.Click
        Dim injected As Boolean, filenameParts, typeParts As String(), metaStream As IO.FileStream, metaSize As Integer

        GetOpenDialog().Title = "Select the file to inject."
        GetOpenDialog().Filter = "Binary Metadata|*.meta|All Files|*.*"
        GetOpenDialog().FileName = "*.meta"
        If GetOpenDialog().ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Injection writes the meta into the map first; the form is refreshed only when it
            ' returns True.
            injected = Me.WriteMetadataToMap(SelectedTagIndex, GetOpenDialog().FileName, GetRecursiveInjectMenuItem().Checked)

            If injected Then
                Dim dataReader As New IO.StreamReader(GetOpenDialog().FileName & ".data")
                ' The first two .data lines are read as the "Filename|..." and "TagType|..." lines
                ' that DumpTagMetadata writes first, so index 1 is the tag filename and the tag
                ' type.
                filenameParts = Split(dataReader.ReadLine, "|")
                typeParts = Split(dataReader.ReadLine, "|")
                dataReader.Close()
                dataReader = Nothing

                metaStream = New IO.FileStream(GetOpenDialog().FileName, IO.FileMode.Open)
                metaSize = metaStream.Length
                metaStream.Close()
                metaStream = Nothing

                ' When the box is shorter than the stored name, only that many leading characters
                ' are taken, so the box length stays the same; e.g. a 10-character box and a
                ' 14-character name give the first 10 characters.
                If GetTagTextBox().Text.Length < filenameParts(1).Length Then
                    GetTagTextBox().Text = filenameParts(1).Substring(0, GetTagTextBox().Text.Length)
                Else
                    GetTagTextBox().Text = filenameParts(1)
                End If
                GetTagComboBox().Text = typeParts(1)
                ' The meta size shown is the length of the injected file, which can be smaller
                ' than the tag's MetaSize because WriteMetadataToMap pads the gap with zeros.
                GetMetaSizeTextBox().Text = metaSize

                Me.ReloadMetadata()
                MsgBox("Complete.", MsgBoxStyle.Information, "Inject Metadata")
            End If
        End If

    End Sub

    Private Sub ToggleOptionClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuInconsistancies.Click
        ' Flips the option that InjectMetadataClick passes as the recursive flag to
        ' WriteMetadataToMap.
        GetRecursiveInjectMenuItem().Checked = Not GetRecursiveInjectMenuItem().Checked
    End Sub

#End Region

#Region " Injecting "
    ''' <summary>
    ''' Injects metadata into the map using the pointer file that lies beside the metadata file.
    ''' </summary>
    ''' <param name="tagIndex">The tag to inject to, if the pointer file contains a reference the other tags are silently injected to.</param>
    ''' <param name="metaPath">The metadata file to inject; its pointer file is the same path with .data appended.</param>
    ''' <param name="recursive">Recursively inject dependencies' meta?</param>
    Public Function WriteMetadataToMap(ByVal tagIndex As Integer, ByVal metaPath As String, Optional ByVal recursive As Boolean = False) As Boolean
        ' Both files are opened with FileMode.Open, which also gives write access, so the map is
        ' written through mapReader's BaseStream.
        Dim metaStream As IO.FileStream, metaReader As IO.BinaryReader, mapStream As IO.FileStream, mapReader As IO.BinaryReader, tag As Functions.Functions.TagInfoStruct
        metaStream = New IO.FileStream(metaPath, IO.FileMode.Open)
        metaReader = New IO.BinaryReader(metaStream)
        mapStream = New IO.FileStream(Map.MapFile, IO.FileMode.Open)
        mapReader = New IO.BinaryReader(mapStream)

        tag = Map.Tags(tagIndex)

        ' A meta file longer than the tag's current MetaSize is refused and nothing is written,
        ' because the tag's region in the map cannot grow here.
        If metaStream.Length <= tag.MetaSize Then
            mapReader.BaseStream.Seek(tag.MetaOffset, IO.SeekOrigin.Begin)
            For byteIndex As Integer = 1 To metaReader.BaseStream.Length
                ' Bytes are copied one at a time from the start of the meta file to the tag's
                ' MetaOffset.
                mapReader.BaseStream.WriteByte(metaReader.ReadByte)
            Next

            If metaStream.Length < tag.MetaSize Then
                mapReader.BaseStream.Seek(tag.MetaOffset + metaStream.Length, IO.SeekOrigin.Begin)
                ' The rest of the old region is zeroed; e.g. a MetaSize of &H100 and a file of
                ' &HF0 bytes give 16 zero bytes. WriteByte("0") converts the string to byte value
                ' 0, not the character '0'.
                For byteIndex As Integer = 1 To tag.MetaSize - metaStream.Length
                    mapReader.BaseStream.WriteByte("0")
                Next
            End If

            ' Called while mapStream is still open, because InjectMetadata receives this stream
            ' rather than a path; the streams are closed only afterwards.
            Me.InjectMetadata(tagIndex, metaPath & ".data", mapStream, False, recursive)
            WriteMetadataToMap = True
        Else
            MsgBox("Meta being injected is larger than the current meta. Cannot inject.", MsgBoxStyle.Critical, "Error")
            WriteMetadataToMap = False
        End If

        metaReader.Close()
        metaStream.Close()
        mapReader.Close()
        mapStream.Close()

        metaReader = Nothing
        metaStream = Nothing
        mapReader = Nothing
        mapStream = Nothing

    End Function

#End Region

#Region " Dumping "

    Public Sub ComputeChecksum()
        Dim reader As IO.BinaryReader, stream As IO.FileStream, startOffset, checksum As Integer
        ' The checksum covers only the bytes from &H800 on, so the value WriteChecksum stores at
        ' 720 lies outside the summed range and does not change it.
        startOffset = &H800
        checksum = 0
        stream = New IO.FileStream(Map.MapFile, IO.FileMode.Open)
        reader = New IO.BinaryReader(stream)
        reader.BaseStream.Seek(startOffset, IO.SeekOrigin.Begin)
        ' Each Int32 from &H800 up to Map.MapLength is XORed in, so the range past &H800 is
        ' expected to be a whole number of words; e.g. the words 1, 2 and 3 XOR to 0.
        For wordIndex As Integer = 0 To (Map.MapLength - startOffset) / 4 - 1
            checksum = checksum Xor reader.ReadInt32
        Next
        Map.Checksum = checksum
        reader.Close()
        stream.Close()
        reader = Nothing
        stream = Nothing
    End Sub

    ''' <summary>
    ''' Writes Map.Checksum at byte 720, so ComputeChecksum must run first for the stored value to
    ''' match the file.
    ''' </summary>
    Public Sub WriteChecksum()
        Dim writer As IO.BinaryWriter, stream As IO.FileStream
        stream = New IO.FileStream(Map.MapFile, IO.FileMode.Open)
        writer = New IO.BinaryWriter(stream)
        writer.BaseStream.Seek(720, IO.SeekOrigin.Begin)
        writer.Write(Map.Checksum)
        writer.Close()
        stream.Close()
        writer = Nothing
        stream = Nothing
    End Sub

    Public Sub DumpMapData()
        Dim writer As IO.BinaryWriter

        ' Output always goes to Data\Dump under the application's folder, and each file is
        ' overwritten with FileMode.Create.
        If Not IO.Directory.Exists(Application.StartupPath & "\Data\Dump") Then IO.Directory.CreateDirectory(Application.StartupPath & "\Data\Dump")

        writer = New IO.BinaryWriter(New IO.FileStream(Application.StartupPath & "\Data\Dump\Metadata.bin", IO.FileMode.Create))
        For tagIndex As Integer = 0 To Map.TagCount - 1
            ' A tag whose Metadata cannot be written shows an error box naming the tag, and the
            ' loop then goes on to the next tag, so Metadata.bin leaves that tag out.
            Try
                writer.Write(Map.Tags(tagIndex).Metadata)
            Catch dumpex As Exception
                MsgBox("WHAT THE FUCK?? WHAT KINDA ERROR HAPPENS DURING A MEMORY DUMP!?!?!!?" & vbCrLf & _
                    "Tag Dump: " & Map.Tags(tagIndex).TagType & " -- " & Map.Tags(tagIndex).Filename, MsgBoxStyle.Critical, "Pretty Mean Looking Exception")
            End Try
        Next
        writer.Close()
        writer = Nothing

        ' The map header, index header and index go to separate files, each written from the Map
        ' field of the same name.
        writer = New IO.BinaryWriter(New IO.FileStream(Application.StartupPath & "\Data\Dump\Map Header.bin", IO.FileMode.Create))
        writer.Write(Map.MapHeader)
        writer.Close()
        writer = Nothing
        writer = New IO.BinaryWriter(New IO.FileStream(Application.StartupPath & "\Data\Dump\Index Header.bin", IO.FileMode.Create))
        writer.Write(Map.IndexHeader)
        writer.Close()
        writer = Nothing
        writer = New IO.BinaryWriter(New IO.FileStream(Application.StartupPath & "\Data\Dump\Index.bin", IO.FileMode.Create))
        writer.Write(Map.Index)
        writer.Close()

        writer = Nothing
    End Sub

    Public Sub RebasePointers(ByVal shift As Integer)
        Dim stream As IO.FileStream, reader As IO.BinaryReader, writer As IO.BinaryWriter,
            words() As String, oldValue As Integer, position As Integer, value As Integer, pointerOffset As Long, tagIndex As Integer, otherIndex As Integer, wordIndex As Integer

        stream = New IO.FileStream(Map.MapFile, IO.FileMode.Open)
        reader = New IO.BinaryReader(stream)
        writer = New IO.BinaryWriter(stream)

        For tagIndex = 0 To Map.TagCount - 1
            ' sbsp tags and tags with no meta are skipped, matching the sbsp exclusion in
            ' DumpTagMetadata.
            If Map.Tags(tagIndex).TagType <> "sbsp" AndAlso Map.Tags(tagIndex).MetaSize / 4 > 0 Then
                ' All words are read before any write, so deciding which words to shift uses the
                ' values as they were before this tag was patched.
                Me.ReadStringArray(Map.Tags(tagIndex).MetaOffset, Map.Tags(tagIndex).MetaSize / 4, words, reader)
                For wordIndex = 0 To words.Length - 1
                    value = CInt(words(wordIndex))
                    If (value = 0) Or (value = -1) Or (value = &HCACACACA) Then Continue For

                    pointerOffset = value - Map.MapMagic

                    If Me.IsInMapMagicRange(value) Then
                        ' Unlike DumpTagMetadata, this bound includes both the meta start and its
                        ' end offset.
                        If pointerOffset >= Map.Tags(tagIndex).MetaOffset And pointerOffset <= Map.Tags(tagIndex).MetaOffset + Map.Tags(tagIndex).MetaSize Then
                            position = Map.Tags(tagIndex).MetaOffset + (wordIndex * 4)
                            reader.BaseStream.Seek(position, IO.SeekOrigin.Begin)
                            oldValue = reader.ReadInt32
                            writer.BaseStream.Seek(position, IO.SeekOrigin.Begin)
                            ' The stored word is adjusted in place; e.g. a shift of &H200 turns
                            ' &H40001000 into &H40001200.
                            writer.Write(shift + oldValue)
                        Else
                            ' A pointer outside the tag's own meta is shifted only if its file
                            ' offset equals some tag's FilenameOffset, and each matching tag adds
                            ' the shift again.
                            For otherIndex = 0 To Map.TagCount - 1
                                If pointerOffset = Map.Tags(otherIndex).FilenameOffset Then
                                    position = Map.Tags(tagIndex).MetaOffset + (wordIndex * 4)
                                    reader.BaseStream.Seek(position, IO.SeekOrigin.Begin)
                                    oldValue = reader.ReadInt32
                                    writer.BaseStream.Seek(position, IO.SeekOrigin.Begin)
                                    writer.Write(shift + oldValue)
                                End If
                            Next
                        End If
                    End If


                Next
            End If
        Next

        writer.Close()
        reader.Close()
        stream.Close()

        writer = Nothing
        reader = Nothing
        stream = Nothing
    End Sub

    Public Sub ListTagOffsetsHex(ByVal shift As Integer)
        For tagIndex As Integer = 0 To Map.TagCount - 1
            ' Each tag receives the hex text of the absolute value of MetaOffset + shift; e.g.
            ' &H1000 with a shift of -&H200 gives "E00".
            Me.WriteTagMetaOffset(tagIndex, Hex(Math.Abs(Map.Tags(tagIndex).MetaOffset + shift)))
        Next
    End Sub


#End Region

#Region " Writing "

    Public Sub WriteBytesAt(ByVal path As String, ByRef data() As Byte, ByVal offset As Long)
        Dim stream As IO.FileStream, writer As IO.BinaryWriter
        ' FileMode.Open throws if the file is missing; the bytes overwrite what is already there,
        ' or extend the file past its end.
        stream = New IO.FileStream(path, IO.FileMode.Open)
        writer = New IO.BinaryWriter(stream)

        writer.BaseStream.Seek(offset, IO.SeekOrigin.Begin)
        writer.Write(data)
        writer.Close()
        stream.Close()
        writer = Nothing
        stream = Nothing

    End Sub

    Public Sub WriteStringAt(ByVal path As String, ByVal text As String, ByVal offset As Long)
        Dim stream As IO.FileStream, writer As IO.BinaryWriter

        stream = New IO.FileStream(path, IO.FileMode.Open)
        writer = New IO.BinaryWriter(stream)

        writer.BaseStream.Seek(offset, IO.SeekOrigin.Begin)
        For charIndex As Integer = 0 To text.Length - 1
            ' Each Char goes through BinaryWriter's encoding, UTF-8 by default, so non-ASCII
            ' characters take more than one byte; "abc" becomes 61 62 63 and then the null written
            ' below.
            writer.Write(text(charIndex))
        Next
        writer.Write(ControlChars.NullChar)

        writer.Close()
        stream.Close()
        writer = Nothing
        stream = Nothing

    End Sub

    Public Sub AppendBytesAligned(ByVal path As String, ByRef data() As Byte, Optional ByVal align As Boolean = True)
        Dim stream As IO.FileStream, writer As IO.BinaryWriter, newLength As Integer

        stream = New IO.FileStream(path, IO.FileMode.Open)
        writer = New IO.BinaryWriter(stream)

        ' The data always goes after the current end of the file.
        writer.BaseStream.Seek(stream.Length, IO.SeekOrigin.Begin)
        writer.Write(data)
        If align Then
            ' The new length comes from AlignTo2048 applied to the length after appending, and
            ' SetLength resizes the file to it.
            newLength = AlignTo2048(stream.Length)
            stream.SetLength(newLength)
            writer.BaseStream.Seek(8, IO.SeekOrigin.Begin)
            ' The aligned length is also stored as an Int32 at byte 8, so that field follows the
            ' file's new size.
            writer.Write(newLength)
        End If
        writer.Close()
        stream.Close()
        writer = Nothing
        stream = Nothing

    End Sub

    Public Sub PatchBitmapOffsets(ByVal shift As Integer)
        Dim tagIndex, bitmapIndex As Integer, submapIndex As Short

        For tagIndex = 0 To Map.TagCount - 1
            If Map.Tags(tagIndex).TagType = "bitm" Then
                Me.LoadBitmaps(tagIndex, False)
                ' Only the first entry's first name is checked, and that decides whether the
                ' offsets of every bitmap in this tag are shifted.
                If Bitmaps.Entries(0).Names(0) = "Internal" Then
                    For bitmapIndex = 0 To Bitmaps.Header.Count - 1
                        For submapIndex = 0 To Bitmaps.Entries(bitmapIndex).Columns - 1
                            ' Each submap keeps its size, and its offset is moved by shift.
                            Me.WriteBitmapOffsets(bitmapIndex, submapIndex, Bitmaps.Entries(bitmapIndex).Sizes(submapIndex), Bitmaps.Entries(bitmapIndex).Offsets(submapIndex) + shift)
                        Next
                    Next
                End If
            End If
        Next
    End Sub

    Public Sub ReplaceTagIdentifier(ByVal newIdentifier As Integer)
        Dim reader As IO.BinaryReader, writer As IO.BinaryWriter, stream As IO.FileStream
        stream = New IO.FileStream(Map.MapFile, IO.FileMode.Open)
        reader = New IO.BinaryReader(stream)
        writer = New IO.BinaryWriter(stream)
        reader.BaseStream.Seek(Map.Tags(0).MetaOffset, IO.SeekOrigin.Begin)
        ' Scans every 4-byte word from tag 0's meta start up to EndOfFile, aligned to that start,
        ' replacing each copy of the last tag's Identifier.
        For position As Int64 = Map.Tags(0).MetaOffset To Map.EndOfFile - 4 Step 4
            If reader.ReadInt32 = Map.Tags(Map.TagCount - 1).Identifier Then
                ' The writer shares the reader's stream, so writing the 4 bytes back at Position -
                ' 4 leaves the position at the next word and the scan stays aligned.
                writer.Seek(reader.BaseStream.Position - 4, IO.SeekOrigin.Begin)
                writer.Write(newIdentifier)
            End If
        Next
        reader.Close()
        writer.Close()
        stream.Close()
        reader = Nothing
        writer = Nothing
        stream = Nothing
    End Sub

    Public Sub PadMapWithZeros()
        Dim writer As IO.BinaryWriter
        writer = New IO.BinaryWriter(New IO.FileStream(Map.MapFile, IO.FileMode.Open))

        ' Start is PointerToIndex + IndexLen + 12 per tag type + 16 per tag; for example,
        ' &H1000 + &H40 + 10×12 + 100×16 = &H16F8. Zeros are written up to Tags(0).MetaOffset,
        ' where tag 0's meta begins.
        writer.BaseStream.Seek(16 * Map.TagCount + Map.TagTypeCount * 12 + Map.IndexLen + Map.PointerToIndex, IO.SeekOrigin.Begin)

        ' If the computed start is at or past tag 0's MetaOffset, the loop does not run and
        ' nothing is written.
        For position As Long = 16 * Map.TagCount + Map.TagTypeCount * 12 + Map.IndexLen + Map.PointerToIndex To Map.Tags(0).MetaOffset - 1
            writer.Write(CByte(0))
        Next

        writer.Close()
        writer = Nothing

    End Sub

    Public Sub MoveIndex(ByVal shift As Integer)
        Dim reader As IO.BinaryReader, writer As IO.BinaryWriter, indexData() As Byte, stream As IO.FileStream

        ' The shift must be left unchanged by AlignTo512, otherwise nothing is moved and an
        ' exception is thrown.
        If Me.AlignTo512(shift) <> shift Then Throw New Exception("Index must be at an offset divisible by 512, or 0x200.")
        Me.AdjustInt32AtOffset(Map.MapFile, 16, shift)

        stream = New IO.FileStream(Map.MapFile, IO.FileMode.Open)
        reader = New IO.BinaryReader(stream)
        writer = New IO.BinaryWriter(stream)
        reader.BaseStream.Seek(Map.PointerToIndex, IO.SeekOrigin.Begin)
        ' Everything from the index to MapLength is read before any write, so shifted source and
        ' target ranges may overlap; e.g. index &H1000, length &H5000 and shift &H200 copy &H4000
        ' bytes to &H1200.
        indexData = reader.ReadBytes(Map.MapLength - Map.PointerToIndex)
        writer.BaseStream.Seek(Map.PointerToIndex + shift, IO.SeekOrigin.Begin)
        ' Bytes between the old and new start are not cleared when the shift is positive.
        writer.Write(indexData)
        indexData = Nothing

        reader.Close()
        reader = Nothing
        writer.Close()
        writer = Nothing
        stream.Close()
        stream = Nothing

    End Sub

    Public Sub CopyFileIntoMap(ByVal path As String, ByVal offset As Long)
        Dim reader As IO.BinaryReader, writer As IO.BinaryWriter, mapStream As IO.FileStream, sourceStream As IO.FileStream
        mapStream = New IO.FileStream(Map.MapFile, IO.FileMode.Open)
        sourceStream = New IO.FileStream(path, IO.FileMode.Open)
        reader = New IO.BinaryReader(sourceStream)
        writer = New IO.BinaryWriter(mapStream)

        writer.BaseStream.Seek(offset, IO.SeekOrigin.Begin)
        ' The whole source file is written at offset, overwriting map bytes there and extending
        ' the map if it runs past the end.
        writer.Write(reader.ReadBytes(sourceStream.Length))

        reader.Close()
        mapStream.Close()
        writer.Close()
        sourceStream.Close()
        writer = Nothing
        sourceStream = Nothing
        reader = Nothing
        mapStream = Nothing

    End Sub

#End Region

#End Region

#End Region

End Class
