' Moves raw sound, model, animation and BSP mesh data between the map file, a tag's meta file and
' loose .raw files on disk. The loaders (LoadModelTable, LoadAnimationTable, LoadBspData) read a
' table of entries from the map into CurrentMetaInfo, _animationCollection or Map.Bsp, and strip
' the kind flags from each offset. The exporters write that cached data out as numbered .raw
' files, so a loader must run first. The importers and injectors write files back into the map and
' patch offsets and lengths in the meta file. They find the meta table's position on a
' "|"-separated line of the companion ".data" file, and several of them resize the map with
' AlignTo512, write its length at byte 8 and call Map.Load so the cached tags match the file.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region ":: DECLARATIONS"
#End Region

    ''' <summary>
    ''' Copies a sound file into the chunk slots of the file named by SoundFile(), at the offsets
    ''' and lengths held in CurrentTagInfo.Part. Both files are opened with FileMode.Open, so each
    ''' must already exist.
    ''' </summary>
    Public Sub InjectSound(ByVal SourceFile As String)

        Dim MainReader As System.IO.BinaryReader
        Dim MainWriter As System.IO.BinaryWriter

        '//SOURCE
        Dim SourceStream As New System.IO.FileStream(SourceFile, System.IO.FileMode.Open)
        Dim SourceLen As Integer

        '//The file that holds the chunks
        Dim MapStream As New System.IO.FileStream(SoundFile(), System.IO.FileMode.Open)

        MainReader = New System.IO.BinaryReader(SourceStream)
        MainWriter = New System.IO.BinaryWriter(MapStream)

        ' Only the first four bytes are tested. For a RIFF file the copy starts after its first 48
        ' bytes and SourceLen leaves them out, so a 1048-byte RIFF file gives 1000. Any other file
        ' is copied from byte 0 at its full length.
        If System.Text.Encoding.ASCII.GetString(MainReader.ReadBytes(4)) = "RIFF" Then
            MainReader.BaseStream.Seek(48, SeekOrigin.Begin)
            SourceLen = SourceStream.Length - 48
        Else
            MainReader.BaseStream.Seek(0, SeekOrigin.Begin)
            SourceLen = SourceStream.Length
        End If

        '//Check Size
        If SourceLen > CurrentTagInfo.Part.PartSize Then
            ' Answering No closes the reader and writer, which also closes both streams, and
            ' returns before anything is written. Yes goes on to the same loop as a sound that
            ' fits.
            If MsgBox("The sound you are injecting is bigger than the current sound and will be truncated to fit the alotted space. Continue?", MsgBoxStyle.YesNo, "Sound Injector") = MsgBoxResult.No Then MainReader.Close() : MainWriter.Close() : Exit Sub
        End If

        Dim i As Short

        '//Main Injection
        For i = 0 To CurrentTagInfo.Range.Max - 1
            ' Chunk i is sought to Offsets(i) and gets the next Lengths(i) bytes of one sequential
            ' read of the source. Lengths 100 and 200 therefore take source bytes 0-99 and
            ' 100-299, counted after any skipped RIFF bytes. Once the source runs out, ReadBytes
            ' returns fewer bytes and the rest of that chunk keeps its old content.
            MainWriter.BaseStream.Seek(CurrentTagInfo.Part.Offsets(i), SeekOrigin.Begin)
            MainWriter.Write(MainReader.ReadBytes(CurrentTagInfo.Part.Lengths(i)))
        Next i

        '//Release those resources
        MainReader.Close()
        MainWriter.Close()
        ' The reader and writer have already closed these streams, so closing the streams again
        ' has no further effect.
        SourceStream.Close()
        MapStream.Close()
        '//Release those pointers back to the garbage collector
        MainReader = Nothing
        MainWriter = Nothing
        SourceStream = Nothing
        MapStream = Nothing
    End Sub

    Public Sub ExportSoundList(ByVal OutputPath As String)
        Dim writer As New System.IO.StreamWriter(OutputPath)

        ' ChunkLen starts at 0 and gains each chunk's length after its line is written, so every
        ' line starts where the previous chunk ended.
        Dim ChunkLen As Integer
        Dim i As Short

        For i = 0 To (CurrentTagInfo.Range.Max - 1)
            ' Each line gives a chunk's start in the concatenated stream and its length. For
            ' example, Lengths 100 and 200 give "SoundChunk|0|100" and "SoundChunk|100|200".
            writer.WriteLine("SoundChunk|" + ChunkLen.ToString + "|" & CurrentTagInfo.Part.Lengths(i))
            ChunkLen += CurrentTagInfo.Part.Lengths(i)
        Next i

        writer.Close()
        writer = Nothing
    End Sub

#Region "Model Import/Export"

    ''' <summary>
    ''' Writes model[0].raw, model[1].raw and so on from a folder into the map, starting at an
    ''' address the user types. Each model gets a slot sized by AlignTo512, and its meta entry gets
    ''' the new offset and length. The map's length is then stored at byte 8 and the map is
    ''' reloaded.
    ''' </summary>
    Public Sub InjectModels(ByVal MetaPath As String)
        ' The model folder is MetaPath with its last extension removed, so "C:\x\tag.meta" reads
        ' from "C:\x\tag". A MetaPath with no "." makes LastIndexOf return -1 and Substring throw.
        Dim SubFolder As String = MetaPath.Substring(0, MetaPath.LastIndexOf("."))
        Dim MapReader As System.IO.BinaryReader
        Dim MapWriter As System.IO.BinaryWriter
        Dim MapStream As System.IO.FileStream

        Dim DataReader As New IO.StreamReader(MetaPath & ".data")
        Dim data() As String
        Dim ModelCount As Integer = 0
        Dim ReflexivePointer As Integer
        Dim insertPoint As Integer
        Dim ModelStream As BinaryReader
        Dim DifferenceSize As Integer
        Dim TotalChange As Integer = 0

        ' The answer is parsed as hex, e.g. "1A00" becomes 6656. Input that isn't hex throws here,
        ' before the map is opened. Cancel or an empty box gives "", and nothing is injected.
        Dim insertText As String = InputBox("Where should the models be injected?")
        If insertText = "" Then DataReader.Close() : Exit Sub
        insertPoint = CInt("&H" & insertText)

        'Get original reflexive count
        Do
            ' The first line whose marker is "Structure|36" or "Reflexive|40" supplies the meta
            ' offset of the model table in field 2 and the model count in field 3. The loop stops
            ' at that line or at a line whose first field is empty.
            data = Split(DataReader.ReadLine, "|")

            If (data(0) = "Structure" And data(1) = "36") Or _
                (data(0) = "Reflexive" And data(1) = "40") Then

                ' Both fields are decimal text and are converted to Integer implicitly.
                ReflexivePointer = data(2)

                ModelCount = data(3)
                Exit Do
            End If
        Loop Until data(0) = ""

        ' The reader and writer share MapStream, so they share one position, and every Seek below
        ' moves both.
        MapStream = New System.IO.FileStream(Map.MapFile, System.IO.FileMode.Open)
        MapReader = New System.IO.BinaryReader(MapStream)
        MapWriter = New System.IO.BinaryWriter(MapStream)

        ' The meta file is opened for in-place writing, and the model entries are patched as each
        ' model is placed.
        Dim MetaWriter As System.IO.BinaryWriter = New System.IO.BinaryWriter(New System.IO.FileStream(MetaPath, System.IO.FileMode.Open))
        Dim i As Integer

        'Start injecting the Submodels
        For i = 0 To ModelCount - 1
            ' The number of files comes from the .data count and not from the folder's contents,
            ' so a missing model[i].raw throws here.
            ModelStream = New BinaryReader(New System.IO.FileStream(SubFolder & "\model[" & i.ToString & "].raw", FileMode.Open))
            ' DifferenceSize is the slot that AlignTo512 gives for this model's length. If that
            ' slot is 1024 for a 700-byte model, the loop below writes 324 zero bytes after it.
            DifferenceSize = AlignTo512(ModelStream.BaseStream.Length)

            MapWriter.BaseStream.Seek(insertPoint, SeekOrigin.Begin)
            MapWriter.Write(ModelStream.ReadBytes(ModelStream.BaseStream.Length))
            ' The zero padding fills the slot, so the next model starts exactly DifferenceSize
            ' bytes after this one.
            For Index As Integer = 1 To (DifferenceSize - ModelStream.BaseStream.Length)
                MapWriter.Write(CByte(0))
            Next

            ' Entries are 92 bytes apart. Byte 56 of entry i gets the model's map offset and byte
            ' 60 its unpadded length. With ReflexivePointer 1000, entry 2 is written at 1000 + 56
            ' + 184 = 1240.
            MetaWriter.BaseStream.Seek(56 + ReflexivePointer + (92 * i), SeekOrigin.Begin)
            MetaWriter.Write(insertPoint)
            MetaWriter.Write(CInt(ModelStream.BaseStream.Length))

            insertPoint = insertPoint + DifferenceSize
            TotalChange = TotalChange + DifferenceSize

            ModelStream.Close()
            ModelStream = Nothing
        Next i
        ' The models overwrite whatever lay at the typed address, and the map grows only if they
        ' ran past its end. The final length, after AlignTo512, is stored as an Int32 at byte 8 of
        ' the map.
        MapWriter.BaseStream.SetLength(AlignTo512(MapWriter.BaseStream.Length))
        MapWriter.BaseStream.Seek(&H8, SeekOrigin.Begin)
        MapWriter.Write(CInt(MapWriter.BaseStream.Length))

        MetaWriter.Close()
        MetaWriter = Nothing
        MapReader.Close()
        MapReader = Nothing
        MapWriter.Close()
        MapWriter = Nothing
        MapStream.Close()
        MapStream = Nothing
        DataReader.Close()
        DataReader = Nothing
        ' Reloading makes Map's cached tags and offsets reflect the rewritten file.
        Call Map.Load()
    End Sub

    ''' <summary>
    ''' Reads the model table of tag TagIndex from the map into CurrentMetaInfo. Count keeps the tag
    ''' index, and later SaveModelTable and ImportModels use both the index and the cached offsets.
    ''' The table's count and pointer sit at MetaOffset + 36, and the pointer minus MapMagic gives
    ''' the table's file offset.
    ''' </summary>
    Public Sub LoadModelTable(ByVal TagIndex As Integer)
        Dim s As New System.IO.FileStream(Map.MapFile, FileMode.Open)
        Dim r As New System.IO.BinaryReader(s)
        ' Clearing the value first means no entries or bytes from a previously loaded tag survive.
        CurrentMetaInfo = Nothing

        CurrentMetaInfo.Count = TagIndex

        ' Entries are 92 bytes apart, so entry i starts at Header.Offset + 92 * i.
        CurrentMetaInfo.Header.Size = 92
        CurrentMetaInfo.Header.Location = Map.Tags(TagIndex).MetaOffset + 36
        r.BaseStream.Seek(CurrentMetaInfo.Header.Location, IO.SeekOrigin.Begin)
        CurrentMetaInfo.Header.Count = r.ReadInt32
        CurrentMetaInfo.Header.Offset = r.ReadInt32 - Map.MapMagic

        ' CheckEntryCount rejects a count larger than the map before it sizes an array. ReDim with
        ' Count as the upper bound makes Count + 1 elements, and the loop fills only the first
        ' Count.
        CheckEntryCount(r, CurrentMetaInfo.Header.Count)
        ReDim CurrentMetaInfo.Images(CurrentMetaInfo.Header.Count)
        For i As Integer = 0 To (CurrentMetaInfo.Header.Count - 1)
            CurrentMetaInfo.Images(i).Header.Size = 16
            ' Byte 72 of each entry holds its own count and pointer pair. With Header.Offset 5000,
            ' entry 1's pair is at 72 + 5000 + 92 = 5164.
            CurrentMetaInfo.Images(i).Header.Location = 72 + (CurrentMetaInfo.Header.Offset + (CurrentMetaInfo.Header.Size * i))

            r.BaseStream.Seek(CurrentMetaInfo.Header.Offset + 4 + (CurrentMetaInfo.Header.Size * i), IO.SeekOrigin.Begin)

            ' Kind is the Int16 at byte 4 of the entry.
            CurrentMetaInfo.Images(i).Kind = r.ReadInt16
            ' OffsetPosition holds the file position of byte 56 of entry i; RawOffset is
            ' read from there and RawSize from byte 60, and both are written back to those same bytes.
            CurrentMetaInfo.Images(i).OffsetPosition = CurrentMetaInfo.Header.Offset + 56 + (CurrentMetaInfo.Header.Size * i)

            r.BaseStream.Seek(CurrentMetaInfo.Images(i).OffsetPosition, IO.SeekOrigin.Begin)
            CurrentMetaInfo.Images(i).RawOffset = r.ReadUInt32
            CurrentMetaInfo.Images(i).RawSize = r.ReadInt32

            ' The top bits of RawOffset are kind flags. They are stripped so the rest is a file
            ' offset, e.g. &H80001200 gives offset &H1200 and kind Alternate.
            If CurrentMetaInfo.Images(i).RawOffset > &H80000000L Then
                CurrentMetaInfo.Images(i).RawOffset -= &H80000000L
                CurrentMetaInfo.Images(i).Format = ElementKind.Alternate
            ElseIf CurrentMetaInfo.Images(i).RawOffset > &H40000000 Then
                CurrentMetaInfo.Images(i).RawOffset -= &H40000000
                CurrentMetaInfo.Images(i).Format = ElementKind.Extended
            Else
                CurrentMetaInfo.Images(i).Format = ElementKind.Default
            End If

            ' The entry's sub-table count and pointer are read and checked, and Chunks is sized
            ' from them, but no chunk contents are read here.
            r.BaseStream.Seek(CurrentMetaInfo.Images(i).Header.Location, System.IO.SeekOrigin.Begin)
            CurrentMetaInfo.Images(i).Header.Count = r.ReadInt32
            CurrentMetaInfo.Images(i).Header.Offset = r.ReadInt32 - Map.MapMagic
            CheckEntryCount(r, CurrentMetaInfo.Images(i).Header.Count)
            ReDim CurrentMetaInfo.Images(i).Chunks(CurrentMetaInfo.Images(i).Header.Count)

            ' Once the flag bits are removed, RawOffset is the offset of the model's raw data and
            ' RawSize is its byte length.
            r.BaseStream.Seek(CurrentMetaInfo.Images(i).RawOffset, SeekOrigin.Begin)
            ' ReadAvailableBytes stops at the end of the map, so an offset or size that runs past
            ' it yields a shorter or empty array instead of failing.
            CurrentMetaInfo.Images(i).Pixels = ReadAvailableBytes(r, CurrentMetaInfo.Images(i).RawSize)
        Next i

        r.Close()
        s.Close()

        r = Nothing
        s = Nothing
    End Sub

    ''' <summary>
    ''' An entry count can't exceed the stream's length in bytes. A count of 1,000,000 read from a
    ''' 200,000-byte map throws EndOfStreamException before any array of that size is made.
    ''' </summary>
    Private Shared Sub CheckEntryCount(ByVal r As System.IO.BinaryReader, ByVal count As Long)
        If count > r.BaseStream.Length Then Throw New System.IO.EndOfStreamException
    End Sub

    ''' <summary>
    ''' Limits the read to the bytes between the current position and the end. With 100 bytes left,
    ''' a count of 300 returns 100 bytes, and a position past the end gives an empty array.
    ''' </summary>
    Private Shared Function ReadAvailableBytes(ByVal r As System.IO.BinaryReader, ByVal count As Integer) As Byte()
        Dim remaining As Long = r.BaseStream.Length - r.BaseStream.Position
        If count > remaining Then count = CInt(Math.Max(remaining, 0))
        Return r.ReadBytes(count)
    End Function

    ''' <summary>
    ''' Writes each cached model's bytes from LoadModelTable to Model[i].raw in OutputFolder.
    ''' FileMode.Create replaces any file of the same name.
    ''' </summary>
    Public Sub ExportModels(ByVal OutputFolder As String)
        Dim w As System.IO.BinaryWriter
        Try
            For i As Integer = 0 To (CurrentMetaInfo.Header.Count - 1)
                w = New IO.BinaryWriter(New IO.FileStream(OutputFolder & "\Model[" & i.ToString & "].raw", IO.FileMode.Create))
                w.Write(CurrentMetaInfo.Images(i).Pixels)
                w.Close()
                w = Nothing
            Next
        Catch ex As Exception
            ' w is unset when the file could not be created.
            If Not w Is Nothing Then w.Close()
            w = Nothing
            ' On any failure the whole output folder is deleted, including models already written
            ' and anything else in it, and the user is told why.
            If IO.Directory.Exists(OutputFolder) Then IO.Directory.Delete(OutputFolder, True)
            MsgBox("The models could not be saved: " & ex.Message, MsgBoxStyle.Critical, "Save Model")
        Finally
            w = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the model count from the meta file, imports the Model[i].raw files into the map
    ''' through ImportModels, and writes each model's flagged offset and size into the meta table.
    ''' It then passes the edited meta to WriteMetadataToMap. CurrentMetaInfo must already be loaded
    ''' by LoadModelTable.
    ''' </summary>
    Public Sub SaveModelTable(ByVal MetaPath As String)
        Dim SourceStream As System.IO.FileStream = New System.IO.FileStream(MetaPath, System.IO.FileMode.Open)
        Dim Reader As System.IO.BinaryReader = New System.IO.BinaryReader(SourceStream)
        Dim Writer As System.IO.BinaryWriter = New System.IO.BinaryWriter(SourceStream)
        Dim DataReader As System.IO.StreamReader = New IO.StreamReader(MetaPath & ".data")
        Dim Fields() As Object
        Dim ReflexivePoint As Integer
        Dim SubmodelCount As Integer
        Dim i As Integer
        'OK so first we gotta check the model count
        Reader.BaseStream.Seek(36, SeekOrigin.Begin)
        ' Byte 36 of the meta file is where LoadModelTable reads the table count, measured from
        ' the tag's MetaOffset in the map.
        SubmodelCount = Reader.ReadInt32

        'Check to make sure that it isn't bigger than what we have in the array, otherwise
        'we are gonna have a problem!
        If SubmodelCount > CurrentMetaInfo.Header.Count Then
            ' If the meta says 5 but only 3 models are loaded, 3 is used and written back to byte
            ' 36, so the meta never lists more entries than ImportModels fills.
            SubmodelCount = CurrentMetaInfo.Header.Count
            Writer.BaseStream.Seek(36, SeekOrigin.Begin)
            Writer.Write(SubmodelCount)
        End If

        'Get the data
        Dim Data As MetaInfo = ImportModels(MetaPath.Substring(0, MetaPath.LastIndexOf(".")), SubmodelCount)

        'Find the submodel
        Fields = Split(DataReader.ReadLine, "|")
        ' Either marker gives the table pointer (field 2), as in InjectModels.
        While Not (Fields(1) = "40" And Fields(0) = "Reflexive") And Not (Fields(1) = "36" And Fields(0) = "Structure")
            Fields = Split(DataReader.ReadLine, "|")
        End While
        ' The Data used below comes from ImportModels, which has already written each model's
        ' bytes over its old location in the map and its new size into the map's entry.
        ReflexivePoint = Fields(2)
        Fields = Nothing

        'Now let's go ahead and write the information
        For i = 0 To (Data.Header.Count - 1)
            ' Byte 56 of each 92-byte entry gets the model's offset with its kind flag put back
            ' (offset &H1200 of kind Alternate is &H80001200), and byte 60 gets its length.
            Writer.BaseStream.Seek(ReflexivePoint + 56 + (92 * i), IO.SeekOrigin.Begin)
            Writer.Write(CUInt(Data.Images(i).RawOffset + IIf(Data.Images(i).Format = ElementKind.Alternate, &H80000000L, IIf(Data.Images(i).Format = ElementKind.Extended, &H40000000L, 0L))))
            ' RawSize is the length of the imported file, so the meta gets the same size that
            ' ImportModels wrote into the map.
            Writer.Write(Data.Images(i).RawSize)
        Next i

        Writer.Close()
        Reader.Close()
        SourceStream.Close()
        DataReader.Close()

        Writer = Nothing
        Reader = Nothing
        SourceStream = Nothing
        DataReader = Nothing
        ' The tag index kept in CurrentMetaInfo.Count by LoadModelTable selects which tag receives
        ' this meta file.
        Call WriteMetadataToMap(CurrentMetaInfo.Count, MetaPath, False)
    End Sub

    ''' <summary>
    ''' Appends every file in SourceFolder to the end of the map, one after another. Each start
    ''' offset is logged in hex, so with a map of &amp;H1A000 bytes the first line is "Submodel #0:
    ''' 0x1A000". Afterwards the map's new length is stored at byte 8.
    ''' </summary>
    Public Sub BuildMapFile(ByVal SourceFolder As String, ByVal LogPath As String)
        Dim writer As New System.IO.StreamWriter(LogPath)
        ' Files are taken in the order GetFiles returns them, and that order fixes the numbering
        ' in the log.
        Dim modelfiles() As String = IO.Directory.GetFiles(SourceFolder)
        Dim modelReader As System.IO.BinaryReader
        Dim w As System.IO.BinaryWriter = New System.IO.BinaryWriter(New System.IO.FileStream(Map.MapFile, IO.FileMode.Open))
        Dim i As Integer

        For i = 0 To modelfiles.Length - 1
            w.BaseStream.Seek(0, IO.SeekOrigin.End)
            writer.WriteLine("Submodel #" & i.ToString & ": " & "0x" & Hex(w.BaseStream.Position))
            modelReader = New System.IO.BinaryReader(New System.IO.FileStream(modelfiles(i), FileMode.Open))
            w.Write(modelReader.ReadBytes(modelReader.BaseStream.Length))

            modelReader.Close()
            modelReader = Nothing

            ' After each file the map is resized with AlignTo512, and the next file is appended at
            ' that new end.
            w.BaseStream.SetLength(AlignTo512(CInt(w.BaseStream.Length)))
        Next
        w.BaseStream.Seek(&H8, IO.SeekOrigin.Begin)
        w.Write(CInt(w.BaseStream.Length))

        w.Close()
        w = Nothing
        writer.Close()
        writer = Nothing
    End Sub

    ''' <summary>
    ''' Reads Model[s].raw for each s below modelcount and writes its bytes over the model's
    ''' existing RawOffset in the map, so no model is moved. The file's length replaces the cached
    ''' and stored size. It returns a MetaInfo holding each model's offset, size and kind for
    ''' SaveModelTable to write into the meta.
    ''' </summary>
    Public Function ImportModels(ByVal sourcefolder As String, Optional ByVal modelcount As Integer = -1) As MetaInfo
        Dim Reader As Object
        Dim Writer As System.IO.BinaryWriter = New System.IO.BinaryWriter(New IO.FileStream(Map.MapFile, FileMode.Open))
        Dim data As MetaInfo
        ' Leaving modelcount at -1 imports every model LoadModelTable loaded.
        If modelcount < 0 Then modelcount = CurrentMetaInfo.Header.Count
        data.Count = CurrentMetaInfo.Count
        data.Header.Count = modelcount

        ' The upper bound is modelcount, so data.Images gets one element more than the loop fills.
        ReDim data.Images(modelcount)

        For s As Integer = 0 To (modelcount - 1)
            Reader = New System.IO.BinaryReader(New System.IO.FileStream(sourcefolder & "\Model[" & s.ToString & "].raw", IO.FileMode.Open))

            ' Reader is declared As Object, so these calls are resolved at run time. The cached
            ' Pixels and RawSize are replaced, so a later ExportModels writes the imported bytes.
            CurrentMetaInfo.Images(s).Pixels = Reader.ReadBytes(Reader.BaseStream.Length)
            CurrentMetaInfo.Images(s).RawSize = Reader.BaseStream.Length

            Reader.Close()
            Reader = Nothing

            data.Images(s).RawOffset = CurrentMetaInfo.Images(s).RawOffset
            data.Images(s).RawSize = CurrentMetaInfo.Images(s).RawSize
            data.Images(s).Format = CurrentMetaInfo.Images(s).Format

            ' RawOffset already has its kind flags removed by LoadModelTable, so this is the
            ' data's real file position.
            Writer.BaseStream.Seek(CurrentMetaInfo.Images(s).RawOffset, SeekOrigin.Begin)
            Writer.Write(CurrentMetaInfo.Images(s).Pixels)
            ' &H3C is byte 60 of entry s, where LoadModelTable read RawSize, so the new length replaces
            ' the old one in place.
            Writer.BaseStream.Seek((CurrentMetaInfo.Header.Offset + (CurrentMetaInfo.Header.Size * s)) + &H3C, IO.SeekOrigin.Begin)
            Writer.Write(CurrentMetaInfo.Images(s).RawSize)
        Next s
        Writer.Close()
        Writer = Nothing
        Reader = Nothing

        Return data
    End Function

#End Region

#Region "Render Geometry"
    ''' <summary>
    ''' Reads the animation table of tag TagIndex into _animationCollection. The table's count and
    ''' pointer are at MetaOffset + &amp;HAC, and entries are &amp;H14 bytes apart, each with a byte
    ''' count at +4 and a flagged offset at +8. With Header.Offset 8000, entry 2's count is read at
    ''' 8000 + 40 + 4 = 8044.
    ''' </summary>
    Public Sub LoadAnimationTable(ByVal TagIndex As Integer)
        Dim b As System.IO.BinaryReader

        ' Clearing first keeps no surfaces from an earlier tag. Count is then reused to hold the
        ' tag index for ExportAnimations.
        _animationCollection = Nothing

        _animationCollection.Count = TagIndex
        b = New IO.BinaryReader(New IO.FileStream(Map.MapFile, IO.FileMode.Open))

        _animationCollection.Header.Location = &HAC
        _animationCollection.Header.Size = &H14


        b.BaseStream.Seek(Map.Tags(TagIndex).MetaOffset + _animationCollection.Header.Location, IO.SeekOrigin.Begin)
        _animationCollection.Header.Count = b.ReadInt32
        _animationCollection.Header.Offset = b.ReadInt32 - Map.MapMagic

        CheckEntryCount(b, _animationCollection.Header.Count)
        ' The upper bound is Count - 1, so the array has exactly Count elements, and a count of 0
        ' leaves it empty.
        ReDim _animationCollection.Surfaces(_animationCollection.Header.Count - 1)
        For i As Integer = 0 To (_animationCollection.Header.Count - 1)
            b.BaseStream.Seek(_animationCollection.Header.Offset + (_animationCollection.Header.Size * i) + 4, IO.SeekOrigin.Begin)
            _animationCollection.Surfaces(i).Count = b.ReadInt32
            ' OffsetPosition records the file position of the offset field.
            _animationCollection.Surfaces(i).OffsetPosition = b.BaseStream.Position
            _animationCollection.Surfaces(i).Offset = b.ReadUInt32

            ' The flags work as in LoadModelTable, so &H40000800 becomes offset &H800 of kind
            ' Extended.
            If _animationCollection.Surfaces(i).Offset > &H80000000L Then
                _animationCollection.Surfaces(i).Offset -= &H80000000L
                _animationCollection.Surfaces(i).Format = ElementKind.Alternate
            ElseIf _animationCollection.Surfaces(i).Offset > &H40000000L Then
                _animationCollection.Surfaces(i).Offset -= &H40000000
                _animationCollection.Surfaces(i).Format = ElementKind.Extended
            Else
                _animationCollection.Surfaces(i).Format = ElementKind.Default
                ' Only Default surfaces have their bytes read. Alternate and Extended ones keep
                ' Bytes as Nothing, and ExportAnimations checks for that.
                b.BaseStream.Seek(_animationCollection.Surfaces(i).Offset, IO.SeekOrigin.Begin)
                _animationCollection.Surfaces(i).Bytes = ReadAvailableBytes(b, _animationCollection.Surfaces(i).Count)
            End If
        Next

        b.Close()
        b = Nothing

    End Sub

    ''' <summary>
    ''' Exports the tag through ExportTagData, then writes each surface's bytes to Animation[i].raw
    ''' in a folder named after metaPath without its extension. The first surface alone decides
    ''' whether any files are written. With inflate True and surface 0 of kind Alternate, nothing is
    ''' written, and with surface 0 unread, nothing is written even when inflate is False.
    ''' </summary>
    Public Sub ExportAnimations(ByVal metaPath As String, ByVal inflate As Boolean)
        Dim reader As New System.IO.BinaryReader(New IO.FileStream(Map.MapFile, IO.FileMode.Open))
        ' The reader is closed right after this call, so ExportTagData has to finish all of its
        ' reading before it returns.
        Call ExportTagData(_animationCollection.Count, metaPath, reader, True)
        reader.Close()
        reader = Nothing

        If (inflate = False Or _animationCollection.Surfaces(0).Format = ElementKind.Default) And Not (_animationCollection.Surfaces(0).Bytes Is Nothing) Then
            Dim folder As String = metaPath.Substring(0, metaPath.LastIndexOf("."))

            If IO.Directory.Exists(folder) = False Then IO.Directory.CreateDirectory(folder)

            For i As Integer = 0 To (_animationCollection.Header.Count - 1)
                ' An Alternate or Extended surface was not read, so it gets no file.
                If _animationCollection.Surfaces(i).Bytes Is Nothing Then Continue For
                Dim h As New System.IO.BinaryWriter(New IO.FileStream(folder & "\Animation[" & i.ToString & "].raw", IO.FileMode.Create))

                h.Write(_animationCollection.Surfaces(i).Bytes)
                h.Close()
                h = Nothing
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Writes every file in the folder named after metaPath into the map. For each file, its slot
    ''' size is passed to the header and pointer updates and to InsertPaddingAtOffset, and then the
    ''' file's bytes are written at TagResource_offset. Each start offset is recorded, and these go
    ''' into the meta table, after which the map is reloaded.
    ''' </summary>
    Public Sub RebuildMapFromFolder(ByVal metaPath As String)
        Dim folder As String = metaPath.Substring(0, metaPath.LastIndexOf("."))
        Dim files() As String = IO.Directory.GetFiles(folder)
        ' Files are placed from the first BSP's cached offset, each one a slot later than the one
        ' before. With &H200000 and a 700-byte file whose slot is 1024, the next file starts at
        ' &H200400.
        Dim TagResource_offset As Integer = Map.Bsp(0).Offset
        ' values(c) keeps file c's start offset for the meta table entries below.
        Dim values(files.Length - 1) As Integer

        For c As Integer = 0 To (files.Length - 1)
            Call Me.AdjustInt32AtOffset(Map.MapFile, 8, AlignTo512(CInt(FileLen(files(c)))))
            Call Me.AdjustInt32AtOffset(Map.MapFile, 16, AlignTo512(CInt(FileLen(files(c)))))
            MovePointers(AlignTo512(CInt(FileLen(files(c)))))
            WriteBspHeaderValues(AlignTo512(CInt(FileLen(files(c)))))

            Call Me.AdjustInt32AtOffset(Map.MapFile, 708, AlignTo512(CInt(FileLen(files(c)))))
            Call Me.AdjustInt32AtOffset(Map.MapFile, 368, AlignTo512(CInt(FileLen(files(c)))))
            InsertPaddingAtOffset(Map.MapFile, TagResource_offset, AlignTo512(CInt(FileLen(files(c)))))
            ' The map is reopened for each file, after the helper calls above have finished with
            ' it.
            Dim Writer As System.IO.BinaryWriter = New IO.BinaryWriter(New IO.FileStream(Map.MapFile, IO.FileMode.Open))

            Dim Reader As New System.IO.BinaryReader(New System.IO.FileStream(files(c), IO.FileMode.Open))
            Writer.BaseStream.Seek(TagResource_offset, IO.SeekOrigin.Begin)
            Writer.Write(Reader.ReadBytes(Reader.BaseStream.Length))

            Writer.Close()
            Writer = Nothing

            Reader.Close()
            Reader = Nothing

            values(c) = TagResource_offset

            TagResource_offset = TagResource_offset + AlignTo512(CInt(FileLen(files(c))))

        Next

        Dim s As New System.IO.FileStream(metaPath, FileMode.Open)
        Dim w As New System.IO.BinaryWriter(s)

        Dim dataReader As New IO.StreamReader(metaPath & ".data")
        Dim fields() As String = Split(dataReader.ReadLine(), "|")

        ' The markers match positions 172 (&HAC) and 176 (&HB0), the same place LoadAnimationTable
        ' reads the table's count and pointer. Field 2 gives the table's meta offset.
        While Not (fields(1) = "176" And fields(0) = "Reflexive") And Not (fields(1) = "172" And fields(0) = "Structure")
            fields = Split(dataReader.ReadLine, "|")
        End While

        Dim reflexive As Integer = CInt(fields(2))
        Dim sizePoint As Integer = CInt(fields(3))

        ' With reflexive 3000, file 1's start is written at 3000 + 20 + 8 = 3028.
        For i As Integer = 0 To (values.Length - 1)
            ' Entries are &H14 bytes apart. Byte 8 of entry i gets the start offset of file i.
            w.BaseStream.Seek(reflexive + (((i * &H14) + &H8)), IO.SeekOrigin.Begin)
            w.Write(values(i))
        Next i

        dataReader.Close()
        dataReader = Nothing

        w.Close()
        w = Nothing

        s.Close()
        s = Nothing
        files = Nothing
        values = Nothing
        Map.Load()
    End Sub

    ''' <summary>
    ''' Finds the BSP whose Tag equals bspTag and reads its raw chunk table into Map.Bsp. When no
    ''' BSP matches, _currentBspIndex becomes -1 and nothing else changes.
    ''' </summary>
    Public Sub LoadBspData(ByVal bspTag As Integer)


        _currentBspIndex = 0
        While _currentBspIndex <= Map.BspCount - 1
            If Map.Bsp(_currentBspIndex).Tag = bspTag Then
                Exit While
            Else
                _currentBspIndex = _currentBspIndex + 1
            End If
        End While

        If _currentBspIndex > Map.BspCount - 1 Then
            _currentBspIndex = -1
            Exit Sub
        End If
        ' Setting this text fires OnBspMagicChanged, which writes the value into the map at slot
        ' _currentBspIndex. The index must therefore be set before this line runs.
        GetBspMagicTextBox().Text = Map.Bsp(_currentBspIndex).Magic.ToString
        GetBspSizeTextBox().Text = Map.Bsp(_currentBspIndex).Size.ToString
        GetBspOffsetTextBox().Text = Hex(Map.Bsp(_currentBspIndex).Offset)

        Dim reader As New IO.BinaryReader(New IO.FileStream(Map.MapFile, IO.FileMode.Open))

        ' The chunk table's count and pointer are at BSP offset + &HAC, and entries are &HB0 bytes
        ' apart. Pointers are turned into file offsets with this BSP's own Magic, as P - Magic +
        ' BSP offset, and not with MapMagic.
        reader.BaseStream.Seek(Map.Bsp(_currentBspIndex).Offset + &HAC, IO.SeekOrigin.Begin)

        Map.Bsp(_currentBspIndex).RawChunkReflexive.Location = &HAC
        Map.Bsp(_currentBspIndex).RawChunkReflexive.Size = &HB0

        Map.Bsp(_currentBspIndex).RawChunkReflexive.Count = reader.ReadInt32
        Map.Bsp(_currentBspIndex).RawChunkReflexive.Offset = (reader.ReadInt32 - Map.Bsp(_currentBspIndex).Magic) + Map.Bsp(_currentBspIndex).Offset

        CheckEntryCount(reader, Map.Bsp(_currentBspIndex).RawChunkReflexive.Count)
        ReDim Map.Bsp(_currentBspIndex).Data(Map.Bsp(_currentBspIndex).RawChunkReflexive.Count - 1)
        For c As Integer = 0 To (Map.Bsp(_currentBspIndex).RawChunkReflexive.Count - 1)
            reader.BaseStream.Seek(Map.Bsp(_currentBspIndex).RawChunkReflexive.Offset + (Map.Bsp(_currentBspIndex).RawChunkReflexive.Size * c), IO.SeekOrigin.Begin)
            ' Each entry begins with two Int16 counts. After the 36-byte skip, the Int32 fields at
            ' bytes 40 to 60 are offset, size, header size, data size, info count and info
            ' pointer. OffsetOffset and SizeOffset record where the offset and size are stored in
            ' the file.
            Map.Bsp(_currentBspIndex).Data(c).VertexCount = reader.ReadInt16
            Map.Bsp(_currentBspIndex).Data(c).IndexCount = reader.ReadInt16

            'skip 36 bytes
            reader.BaseStream.Seek(36, IO.SeekOrigin.Current)
            Map.Bsp(_currentBspIndex).Data(c).OffsetOffset = reader.BaseStream.Position
            Map.Bsp(_currentBspIndex).Data(c).Offset = reader.ReadInt32
            Map.Bsp(_currentBspIndex).Data(c).SizeOffset = reader.BaseStream.Position
            Map.Bsp(_currentBspIndex).Data(c).Size = reader.ReadInt32
            Map.Bsp(_currentBspIndex).Data(c).HeaderSize = reader.ReadInt32
            Map.Bsp(_currentBspIndex).Data(c).DataSize = reader.ReadInt32
            Map.Bsp(_currentBspIndex).Data(c).InfoReflexive.Count = reader.ReadInt32
            Map.Bsp(_currentBspIndex).Data(c).InfoReflexive.Offset = (reader.ReadInt32 - Map.Bsp(_currentBspIndex).Magic) + Map.Bsp(_currentBspIndex).Offset
            Map.Bsp(_currentBspIndex).Data(c).InfoReflexive.Size = &H10
            Map.Bsp(_currentBspIndex).Data(c).InfoReflexive.Location = &H38

            CheckEntryCount(reader, Map.Bsp(_currentBspIndex).Data(c).InfoReflexive.Count)
            ' The upper bound is the info count, so Info has one element more than the loop fills.
            ReDim Map.Bsp(_currentBspIndex).Data(c).Info(Map.Bsp(_currentBspIndex).Data(c).InfoReflexive.Count)
            For i As Integer = 0 To (Map.Bsp(_currentBspIndex).Data(c).InfoReflexive.Count - 1)
                ' Info entries are &H10 bytes apart, with size at +8 and offset at +12. That
                ' offset is used as a file position directly, without the magic.
                reader.BaseStream.Seek(Map.Bsp(_currentBspIndex).Data(c).InfoReflexive.Offset + (Map.Bsp(_currentBspIndex).Data(c).InfoReflexive.Size * i) + 8, IO.SeekOrigin.Begin)
                Map.Bsp(_currentBspIndex).Data(c).Info(i).Size = reader.ReadInt32
                Map.Bsp(_currentBspIndex).Data(c).Info(i).Offset = reader.ReadInt32

                reader.BaseStream.Seek(Map.Bsp(_currentBspIndex).Data(c).Info(i).Offset, IO.SeekOrigin.Begin)
                Map.Bsp(_currentBspIndex).Data(c).Info(i).Raw = ReadAvailableBytes(reader, Map.Bsp(_currentBspIndex).Data(c).Info(i).Size)
            Next

            ' The chunk's own Offset is likewise a direct file position, and its Size bytes become
            ' Raw.
            reader.BaseStream.Seek(Map.Bsp(_currentBspIndex).Data(c).Offset, IO.SeekOrigin.Begin)
            Map.Bsp(_currentBspIndex).Data(c).Raw = ReadAvailableBytes(reader, Map.Bsp(_currentBspIndex).Data(c).Size)
        Next

        reader.Close()
        reader = Nothing
    End Sub

    ''' <summary>
    ''' Writes the loaded data of the BSP whose Tag equals the form's Tag. Each chunk goes to
    ''' Mesh[c].raw and each of its info blocks to Resource[c][j].raw. The data is taken from what
    ''' LoadBspData cached, so it must have run for that BSP.
    ''' </summary>
    Public Sub ExportBspMeshes(ByVal folder As String)
        Dim i As Integer
        For i = 0 To (Map.BspCount - 1)
            If Map.Bsp(i).Tag = Me.Tag Then
                GoTo Good
            End If
        Next i
        ' When no BSP matches the form's Tag, nothing is written.
        i = -1
        Exit Sub
Good:
        For c As Integer = 0 To (Map.Bsp(i).RawChunkReflexive.Count - 1)
            Dim raw As New IO.BinaryWriter(New IO.FileStream(folder & "\Mesh[" & c.ToString & "].raw", IO.FileMode.Create))
            raw.Write(Map.Bsp(i).Data(c).Raw)
            raw.Close()
            raw = Nothing

            For j As Integer = 0 To (Map.Bsp(i).Data(c).InfoReflexive.Count - 1)
                Dim rawInfo As New IO.BinaryWriter(New IO.FileStream(folder & "\Resource[" & c.ToString & "][" & j.ToString & "]" & ".raw", IO.FileMode.Create))
                rawInfo.Write(Map.Bsp(i).Data(c).Info(j).Raw)
                rawInfo.Close()
                rawInfo = Nothing
            Next j
        Next c
    End Sub


    ''' <summary>
    ''' Writes the typed magic as an Int32 into the map's BSP header table, whose slots are 68 bytes
    ''' apart, at byte 8 of slot _currentBspIndex. Index 2 writes at BspOffset + 144. The cached
    ''' Magic is updated too, so later pointer translation in LoadBspData uses it.
    ''' </summary>
    Private Sub OnBspMagicChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBspMagic.TextChanged
        ' Text that is no number yet, e.g. a cleared box, writes nothing.
        If Not IsNumeric(GetBspMagicTextBox().Text) Then Exit Sub
        Dim w As New IO.BinaryWriter(New IO.FileStream(Map.MapFile, IO.FileMode.Open))
        w.BaseStream.Seek(Map.BspOffset + 8 + (_currentBspIndex * 68), IO.SeekOrigin.Begin)
        w.Write(CInt(GetBspMagicTextBox().Text))
        Map.Bsp(_currentBspIndex).Magic = CInt(GetBspMagicTextBox().Text)
        w.Close()
        w = Nothing
    End Sub

#End Region

End Class
