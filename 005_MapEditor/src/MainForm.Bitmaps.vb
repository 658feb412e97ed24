' Reads the bitmap table of one tag's metadata from the open map, pulls each bitmap's chunks from
' the map itself or from mainmenu.map, shared.map or single_player_shared.map, and shows them as a
' tree with a preview. LoadBitmaps parses the entry table through ReadBitmapEntries, then
' ReadBitmapChunks fills Blocks through ReadChunk and hands off to RebuildTree, which calls
' UpdatePreview. The parsed Bitmaps collection is shared state: most later methods use the slot
' positions, flagged offsets and sizes it recorded to export chunks, rewrite slots, inject files
' and change brightness, so LoadBitmaps must run first. SelectedParentTag and ChunkNumber pick the
' bitmap and chunk being shown.
Imports System.IO

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Parses the bitmap table of the tag at tagIndex and loads every chunk into memory. The
    ''' table's count and pointer sit 68 bytes into the tag's metadata; the pointer is a memory
    ''' address, so MapMagic is subtracted to get a file offset. On success, both streams are closed
    ''' by ReadBitmapChunks, not here.
    ''' </summary>
    Public Sub LoadBitmaps(ByVal tagIndex As Integer, Optional ByVal refreshTree As Boolean = True)
        Dim fs As New FileStream(Map.MapFile, FileMode.Open)
        Dim mapReader As New BinaryReader(fs)

        Bitmaps = New BspCollection
        ' Count stores the tag index, not a number of items; ExportBitmaps and SaveMap also read
        ' it back to find the tag again.
        Bitmaps.Count = tagIndex
        Bitmaps.Header.Location = 68 + Map.Tags(tagIndex).MetaOffset
        ' Each bitmap entry is 116 bytes; ReadBitmapEntries, ImportMapFolder and SaveMap all step
        ' through the table with this stride.
        Bitmaps.Header.Size = 116

        mapReader.BaseStream.Seek(Bitmaps.Header.Location, SeekOrigin.Begin)
        Bitmaps.Header.Count = mapReader.ReadInt32()
        Bitmaps.Header.Offset = mapReader.ReadInt32() - Map.MapMagic

        ' Rejects a negative count or offset, or a table that would run past the end of the file.
        ' The sum is taken in Long so a large count times 116 cannot overflow. For example, an
        ' offset of 0x1000 with 3 entries needs 0x1000 + 348 bytes of file.
        If Bitmaps.Header.Count < 0 OrElse Bitmaps.Header.Offset < 0 OrElse _
           CLng(Bitmaps.Header.Offset) + CLng(Bitmaps.Header.Size) * CLng(Bitmaps.Header.Count) > fs.Length Then
            mapReader.Close() : fs.Close()
            Throw New EndOfStreamException
        End If

        ReadBitmapEntries(mapReader, Bitmaps)
        ReadBitmapChunks(fs, mapReader, refreshTree)
    End Sub

    ''' <summary>
    ''' Reads the Header.Count entries of Header.Size bytes from Header.Offset into bitmaps.Entries.
    ''' TagWriter reads the bitmap entries with it too.
    ''' </summary>
    Public Shared Sub ReadBitmapEntries(ByVal mapReader As BinaryReader, ByRef bitmaps As BspCollection)
        Dim bitmapIndex As Integer
        Dim chunkIndex As Integer
        Dim maplocation As UInt32
        Dim chunkCount As Integer

        ' ReDim takes an upper bound, so Entries gets Header.Count + 1 slots; the loops below only
        ' fill indexes 0 to Count - 1.
        ReDim bitmaps.Entries(bitmaps.Header.Count)
        For bitmapIndex = 0 To bitmaps.Header.Count - 1
            ' Entry i starts at Offset + 116 * i; for i = 2 that is Offset + 232.
            mapReader.BaseStream.Seek(bitmaps.Header.Offset + bitmaps.Header.Size * bitmapIndex, SeekOrigin.Begin)
            ' The 4-char name plus ten Int16 fields take 24 bytes, and the 4-byte skip below
            ' leaves the reader at entry + 28, the first chunk offset slot.
            bitmaps.Entries(bitmapIndex).Name = New String(mapReader.ReadChars(4))
            bitmaps.Entries(bitmapIndex).PixelWidth = mapReader.ReadInt16()
            bitmaps.Entries(bitmapIndex).PixelHeight = mapReader.ReadInt16()
            bitmaps.Entries(bitmapIndex).PixelDepth = mapReader.ReadInt16()
            bitmaps.Entries(bitmapIndex).MarkerCount = mapReader.ReadInt16()
            bitmaps.Entries(bitmapIndex).FormatCode = mapReader.ReadInt16()
            bitmaps.Entries(bitmapIndex).Height = mapReader.ReadInt16()
            bitmaps.Entries(bitmapIndex).Depth = mapReader.ReadInt16()
            bitmaps.Entries(bitmapIndex).Layers = mapReader.ReadInt16()
            bitmaps.Entries(bitmapIndex).Frames = mapReader.ReadInt16()
            bitmaps.Entries(bitmapIndex).Rate = mapReader.ReadInt16()
            mapReader.BaseStream.Seek(4, SeekOrigin.Current)

            chunkCount = 0
            maplocation = 0
            ' Chunk offsets are read one UInt32 at a time until the 0xFFFFFFFF marker. Offset
            ' slots start at entry + 28 and sizes at entry + 52, which leaves room for six offset
            ' slots.
            Do Until maplocation = &HFFFFFFFFL
                maplocation = mapReader.ReadUInt32
                If maplocation = &HFFFFFFFFL Then Exit Do
                chunkCount += 1

                ' The arrays grow to an upper bound of chunkCount, so they always hold one
                ' slot past the last chunk read.
                ReDim Preserve bitmaps.Entries(bitmapIndex).Offsets(chunkCount)
                ReDim Preserve bitmaps.Entries(bitmapIndex).Sizes(chunkCount)
                ReDim Preserve bitmaps.Entries(bitmapIndex).Names(chunkCount)
                ReDim Preserve bitmaps.Entries(bitmapIndex).Indexes.DataPositions(chunkCount)
                ReDim Preserve bitmaps.Entries(bitmapIndex).Indexes.RawPositions(chunkCount)
                ' Records this offset slot's file position (the reader is already 4 bytes past
                ' it), so WriteBitmapOffsets can overwrite the slot later.
                bitmaps.Entries(bitmapIndex).Indexes.DataPositions(chunkCount - 1) = mapReader.BaseStream.Position - 4

                ' The top bits say where the chunk lives and are stripped from the stored offset.
                ' The 0x80000000 test comes first, so 0x80001234 becomes External Shared at 0x1234
                ' and 0x40000010 becomes External Main Menu at 0x10; a value with both bits set
                ' counts as shared and keeps bit 30.
                If maplocation >= &H80000000L Then
                    maplocation -= &H80000000L
                    bitmaps.Entries(bitmapIndex).Names(chunkCount - 1) = "External Shared"
                ElseIf maplocation >= &H40000000L Then
                    maplocation -= &H40000000L
                    bitmaps.Entries(bitmapIndex).Names(chunkCount - 1) = "External Main Menu"
                Else
                    bitmaps.Entries(bitmapIndex).Names(chunkCount - 1) = "Internal"
                End If

                bitmaps.Entries(bitmapIndex).Offsets(chunkCount - 1) = maplocation
            Loop
            ' Sizes are read from entry + 52 onward, one Int32 per chunk found above, in the same
            ' order as the offsets; RawPositions keeps each size slot's position for
            ' WriteBitmapOffsets.
            mapReader.BaseStream.Seek(bitmaps.Header.Offset + bitmaps.Header.Size * bitmapIndex + 52L, SeekOrigin.Begin)
            For chunkIndex = 0 To chunkCount - 1
                bitmaps.Entries(bitmapIndex).Indexes.RawPositions(chunkIndex) = mapReader.BaseStream.Position
                bitmaps.Entries(bitmapIndex).Sizes(chunkIndex) = mapReader.ReadInt32()
            Next
            ' Columns is the chunk count that every later loop over an entry's chunks uses as its
            ' bound.
            bitmaps.Entries(bitmapIndex).Columns = chunkCount
        Next
    End Sub

    ''' <summary>
    ''' Reads the bytes of each chunk into Blocks, choosing the source file by the location name set
    ''' in ReadBitmapEntries. External maps are looked up in Map.MapDir and opened and closed once
    ''' per chunk. It closes the map stream it was given, so it must be the last step of
    ''' LoadBitmaps.
    ''' </summary>
    Private Sub ReadBitmapChunks(ByVal fs As FileStream, ByVal mapReader As BinaryReader, ByVal refreshTree As Boolean)
        Dim bitmapIndex As Integer
        Dim singlePlayerSharedReader As BinaryReader = Nothing
        Dim sharedReader As BinaryReader = Nothing
        Dim mainMenuReader As BinaryReader = Nothing
        Dim submapIndex As Integer

        For bitmapIndex = 0 To Bitmaps.Header.Count - 1
            ' Blocks gets Columns + 1 slots, matching the upper-bound sizing of the other
            ' per-chunk arrays.
            ReDim Bitmaps.Entries(bitmapIndex).Blocks(Bitmaps.Entries(bitmapIndex).Columns)

            For submapIndex = 0 To Bitmaps.Entries(bitmapIndex).Columns - 1
                Select Case Bitmaps.Entries(bitmapIndex).Names(submapIndex)
                    Case "Internal"
                        Bitmaps.Entries(bitmapIndex).Blocks(submapIndex).Bytes = ReadChunk(mapReader, Bitmaps.Entries(bitmapIndex).Offsets(submapIndex), Bitmaps.Entries(bitmapIndex).Sizes(submapIndex))

                    Case "External Shared"
                        ' Shared chunks come from single_player_shared.map for a Campaign map and
                        ' from shared.map for a Multiplayer map; for any other MapType the block
                        ' is left without bytes.
                        Select Case Map.MapType
                            Case "Campaign"
                                singlePlayerSharedReader = New BinaryReader(New FileStream(Map.MapDir & "\single_player_shared.map", FileMode.Open))
                                Bitmaps.Entries(bitmapIndex).Blocks(submapIndex).Bytes = ReadChunk(singlePlayerSharedReader, Bitmaps.Entries(bitmapIndex).Offsets(submapIndex), Bitmaps.Entries(bitmapIndex).Sizes(submapIndex))
                                singlePlayerSharedReader.Close() : singlePlayerSharedReader = Nothing
                            Case "Multiplayer"
                                sharedReader = New BinaryReader(New FileStream(Map.MapDir & "\shared.map", FileMode.Open))
                                Bitmaps.Entries(bitmapIndex).Blocks(submapIndex).Bytes = ReadChunk(sharedReader, Bitmaps.Entries(bitmapIndex).Offsets(submapIndex), Bitmaps.Entries(bitmapIndex).Sizes(submapIndex))
                                sharedReader.Close() : sharedReader = Nothing
                        End Select

                    Case "External Main Menu"
                        mainMenuReader = New BinaryReader(New FileStream(Map.MapDir & "\mainmenu.map", FileMode.Open))
                        Bitmaps.Entries(bitmapIndex).Blocks(submapIndex).Bytes = ReadChunk(mainMenuReader, Bitmaps.Entries(bitmapIndex).Offsets(submapIndex), Bitmaps.Entries(bitmapIndex).Sizes(submapIndex))
                        mainMenuReader.Close() : mainMenuReader = Nothing
                End Select
            Next
        Next

        mapReader.Close() : fs.Close()
        mapReader = Nothing : fs = Nothing

        ' Callers that pass False keep the current tree and selection.
        If refreshTree Then RebuildTree()
    End Sub

    ''' <summary>
    ''' Range-checks the request against the stream length before seeking, so a bad offset or size
    ''' from the table raises EndOfStreamException instead of giving a short read. On failure it
    ''' closes the reader it was given, which may be the caller's map reader.
    ''' </summary>
    Friend Shared Function ReadChunk(ByVal reader As BinaryReader, ByVal offset As Long, ByVal size As Integer) As Byte()
        If size < 0 OrElse offset < 0 OrElse offset + size > reader.BaseStream.Length Then
            reader.Close()
            Throw New EndOfStreamException
        End If
        reader.BaseStream.Seek(offset, SeekOrigin.Begin)
        Return reader.ReadBytes(size)
    End Function

    ''' <summary>
    ''' With rebuild True, replaces the tree with one node per bitmap and one child per chunk, then
    ''' resets the selection to bitmap 0, chunk 0. With rebuild False, fills the offset, size and
    ''' map-name boxes for the current SelectedParentTag and ChunkNumber. Both paths end by
    ''' refreshing the name label and the preview.
    ''' </summary>
    Public Sub RebuildTree(Optional ByVal rebuild As Boolean = True)
        If rebuild Then
            ' SelectedParentTag and ChunkNumber double as counters while building, so each node's
            ' Tag is its bitmap index and each child's Tag is its chunk index; both are reset to 0
            ' afterward.
            SelectedParentTag = 0 : ChunkNumber = 0
            GetBitmapsTree().Nodes.Clear()

            Dim mapnode As New TreeNode
            Dim mapsubnode As New TreeNode
            Dim mapforeachbitmap As Integer
            Dim mapforeachsubmap As Integer
            For mapforeachbitmap = 0 To Bitmaps.Header.Count - 1
                mapsubnode = New TreeNode : mapnode = New TreeNode
                mapnode.Tag = SelectedParentTag
                mapnode.Text = "Bitmap " & (mapforeachbitmap + 1).ToString
                GetBitmapsTree().Nodes.Add(mapnode)

                ChunkNumber = 0
                For mapforeachsubmap = 0 To Bitmaps.Entries(mapforeachbitmap).Columns - 1
                    mapsubnode = New TreeNode
                    mapsubnode.Tag = ChunkNumber
                    mapsubnode.Text = "Submap " & (mapforeachsubmap + 1).ToString
                    GetBitmapsTree().Nodes(GetBitmapsTree().Nodes.IndexOf(mapnode)).Nodes.Add(mapsubnode)
                    ChunkNumber += 1
                Next
                SelectedParentTag += 1
            Next

            SelectedParentTag = 0 : ChunkNumber = 0
        Else
            Try
                ' Any failure here, such as an index past the entry's chunks, is swallowed and the
                ' boxes keep their old text. The offset is shown in hex without its location flag.
                GetBitmapOffsetTextBox().Text = Hex(Bitmaps.Entries(SelectedParentTag).Offsets(ChunkNumber))
                GetBitmapSizeTextBox().Text = Bitmaps.Entries(SelectedParentTag).Sizes(ChunkNumber).ToString
                GetBitmapMapLabel().Text = "Map: " & Bitmaps.Entries(SelectedParentTag).Names(ChunkNumber)
            Catch ex As Exception
            End Try
        End If

        GetBitmapNameLabel().Text = Map.Tags(SelectedTagIndex).Filename
        UpdatePreview()
    End Sub

    ''' <summary>
    ''' Opens the map and the three external maps, lets TagWriter decode the bitmap tag and draw the
    ''' bitmap at SelectedParentTag, then stores the image and info text on that entry. Any error,
    ''' including a missing external map, is swallowed.
    ''' </summary>
    Public Sub UpdatePreview()
        Dim bitmap As New TagWriter
        Dim s As New Object
        Dim spl As New Object
        Dim mpl As New Object
        Dim mm As New Object
        Try
            s = New FileStream(Map.MapFile, FileMode.Open)
            mm = New FileStream(Map.MapDir & "\mainmenu.map", FileMode.Open)
            spl = New FileStream(Map.MapDir & "\single_player_shared.map", FileMode.Open)
            mpl = New FileStream(Map.MapDir & "\shared.map", FileMode.Open)

            Dim logo As PictureBox = GetBitmapPictureBox()
            bitmap.SetPictureBox(logo)
            SetBitmapPictureBox(logo)
            ' Bitmaps.Count holds the tag index passed to LoadBitmaps, not a count.
            bitmap.LoadBitmap(s, Map.Tags(Bitmaps.Count).MetaOffset, Map.MapMagic, Map.Tags(Bitmaps.Count).Filename, mpl, mm, spl)
            bitmap.ShowBitmap(SelectedParentTag)
            Bitmaps.Entries(SelectedParentTag).Thumbnail = GetBitmapPictureBox().Image
            Bitmaps.Entries(SelectedParentTag).Reference.Text2 = bitmap.GetInfoLabel().Text
            GetBitmapPropertiesLabel().Text = Bitmaps.Entries(SelectedParentTag).Reference.Text2
        Catch

        End Try
        ' The streams are declared as Object and closed late bound; a failure while closing is
        ' swallowed too.
        Try
            s.Close() : s = Nothing
            mpl.Close() : mpl = Nothing
            spl.Close() : spl = Nothing
            mm.Close() : mm = Nothing
        Catch

        End Try
        bitmap = Nothing
    End Sub

    ''' <summary>
    ''' Loads the bitmap the same way as UpdatePreview, but draws into a BitmapPreviewForm and shows
    ''' it modally; the four streams stay open until the dialog closes.
    ''' </summary>
    Public Sub ShowPreviewDialog()
        Dim p As New BitmapPreviewForm
        Dim bitmap As New TagWriter
        Dim s As New Object
        Dim spl As New Object
        Dim mpl As New Object
        Dim mm As New Object
        Try
            s = New FileStream(Map.MapFile, FileMode.Open)
            mm = New FileStream(Map.MapDir & "\mainmenu.map", FileMode.Open)
            spl = New FileStream(Map.MapDir & "\single_player_shared.map", FileMode.Open)
            mpl = New FileStream(Map.MapDir & "\shared.map", FileMode.Open)

            bitmap.SetPictureBox(p.PreviewBox)
            bitmap.LoadBitmap(s, Map.Tags(Bitmaps.Count).MetaOffset, Map.MapMagic, Map.Tags(Bitmaps.Count).Filename, mpl, mm, spl)
            bitmap.ShowBitmap(SelectedParentTag)

            p.ShowDialog()
        Catch

        End Try
        Try
            s.Close() : s = Nothing
            mpl.Close() : mpl = Nothing
            spl.Close() : spl = Nothing
            mm.Close() : mm = Nothing
        Catch

        End Try
        bitmap = Nothing
    End Sub

    ''' <summary>
    ''' Dumps one chunk's in-memory bytes to fileName, replacing any existing file; Blocks must have
    ''' been filled by LoadBitmaps.
    ''' </summary>
    Public Sub WriteBitmapRaw(ByVal fileName As String, ByVal bitmapIndex As Integer, ByVal submapIndex As Short)
        Dim writer As New BinaryWriter(New FileStream(fileName, FileMode.Create))
        writer.Write(Bitmaps.Entries(bitmapIndex).Blocks(submapIndex).Bytes)
        writer.Close() : writer = Nothing
    End Sub
    ''' <summary>
    ''' Overwrites one chunk's offset slot and size slot in the map file. The slots are contiguous
    ''' 4-byte fields, so chunk n sits at slot 0's recorded position plus 4 * n; for submap 2 that
    ''' is DataPositions(0) + 8. Bitmaps in memory is not updated.
    ''' </summary>
    Public Sub WriteBitmapOffsets(ByVal bitmapIndex As Integer, ByVal submapIndex As Short, ByVal size As Integer, ByVal offset As Integer)
        Dim fs As New FileStream(Map.MapFile, FileMode.Open)
        Dim writer As New BinaryWriter(fs)

        writer.BaseStream.Seek(Bitmaps.Entries(bitmapIndex).Indexes.DataPositions(0) + (4 * submapIndex), SeekOrigin.Begin)
        ' An offset of 0 or -1 is written as 0xFFFFFFFF, which LoadBitmaps reads as the end of the
        ' offset list. A shared offset has the sign bit set and is written as it is.
        If offset > 0 Or offset < -1 Then
            writer.Write(offset)
        Else : writer.Write(CByte(255)) : writer.Write(CByte(255)) : writer.Write(CByte(255)) : writer.Write(CByte(255))
        End If

        writer.BaseStream.Seek(Bitmaps.Entries(bitmapIndex).Indexes.RawPositions(0) + (4 * submapIndex), SeekOrigin.Begin)
        writer.Write(size)
        writer.Close() : fs.Close()
        writer = Nothing : fs = Nothing
    End Sub

    ''' <summary>
    ''' The metadata goes to fileName and fileName.data, and the raw files into a folder named after
    ''' fileName without its extension, as Bitmap[i][j].raw. SaveMap reads the same names back.
    ''' </summary>
    Public Sub ExportBitmaps(ByVal fileName As String, ByVal submaps As Boolean)
        Dim reader As New BinaryReader(New FileStream(Map.MapFile, FileMode.Open))

        ExportTagData(Bitmaps.Count, fileName, reader, False)

        reader.Close() : reader = Nothing

        ' Raw chunk files are written when submaps is False or when the first chunk of the first
        ' bitmap is internal. Not binds looser than =, so the test reads as Not (submaps = True).
        If Not submaps = True Or Bitmaps.Entries(0).Names(0) = "Internal" Then
            ' The folder is fileName up to its last dot, so fileName must contain a dot or
            ' Substring throws.
            Dim folder As String = fileName.Substring(0, fileName.LastIndexOf("."))

            Dim writer As BinaryWriter
            Dim bitmapIndex As Integer
            Dim submapIndex As Integer

            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            For bitmapIndex = 0 To Bitmaps.Header.Count - 1
                For submapIndex = 0 To Bitmaps.Entries(bitmapIndex).Columns - 1
                    writer = New BinaryWriter(New FileStream(folder & "\Bitmap[" & bitmapIndex.ToString & "][" & submapIndex.ToString & "].raw", FileMode.Create))
                    writer.Write(Bitmaps.Entries(bitmapIndex).Blocks(submapIndex).Bytes)
                    writer.Close() : writer = Nothing
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Inserts every file in the folder named after fileName into the map at Map.PointerToIndex,
    ''' one after another, then writes their new positions into the chunk offset slots of the
    ''' exported metadata file and reloads the map. Files are taken in Directory.GetFiles order and
    ''' matched to slots in that same order.
    ''' </summary>
    Public Sub ImportMapFolder(ByVal fileName As String)
        Dim fileIndex As Integer
        Dim walker As Integer
        Dim bitmapIndex As Integer
        Dim placedCount As Integer
        Dim slotIndex As Integer
        Dim br As BinaryReader
        Dim bw As BinaryWriter

        Dim folder As String = fileName.Substring(0, fileName.LastIndexOf("."))
        Dim filesinfolder() As String = Directory.GetFiles(folder)
        Dim dataStream As FileStream
        Dim slotValue As Integer

        Dim nextoffset As Integer = Map.PointerToIndex

        Dim fileoffsets(filesinfolder.Length - 1) As Integer

        For fileIndex = 0 To filesinfolder.Length - 1
            ' Before each insertion, header fields grow by AlignTo512 of the file's length: the
            ' Int32s at 8 and 16, and also at 708 and 368 when IsStringTableShifted is True.
            AdjustInt32AtOffset(Map.MapFile, 8L, AlignTo512(CInt(FileLen(filesinfolder(fileIndex)))))
            AdjustInt32AtOffset(Map.MapFile, 16L, AlignTo512(CInt(FileLen(filesinfolder(fileIndex)))))
            Select Case IsStringTableShifted()
                Case True
                    AdjustInt32AtOffset(Map.MapFile, 708L, AlignTo512(CInt(FileLen(filesinfolder(fileIndex)))))
                    AdjustInt32AtOffset(Map.MapFile, 368L, AlignTo512(CInt(FileLen(filesinfolder(fileIndex)))))
                Case False
            End Select
            ' Padding opens room at nextoffset and the file's bytes are copied over its start;
            ' nextoffset then moves past the aligned length so the next file follows.
            InsertPaddingAtOffset(Map.MapFile, nextoffset, AlignTo512(CInt(FileLen(filesinfolder(fileIndex)))))

            bw = New BinaryWriter(New FileStream(Map.MapFile, FileMode.Open))
            br = New BinaryReader(New FileStream(filesinfolder(fileIndex), FileMode.Open))
            bw.BaseStream.Seek(nextoffset, SeekOrigin.Begin)
            bw.Write(br.ReadBytes(CInt(br.BaseStream.Length)))
            bw.Close() : bw = Nothing
            br.Close() : br = Nothing

            fileoffsets(fileIndex) = nextoffset
            nextoffset += AlignTo512(CInt(FileLen(filesinfolder(fileIndex))))
        Next

        dataStream = New FileStream(fileName, FileMode.Open)
        br = New BinaryReader(dataStream)
        bw = New BinaryWriter(dataStream)

        Dim sr As StreamReader = New StreamReader(fileName & ".data")
        Dim parts() As String = Split(sr.ReadLine, "|")

        ' Scans the .data file for the first Reflexive line with value 72 or Structure line with
        ' value 68; its third field is the bitmap block's position in fileName. And binds tighter
        ' than Or here.
        Do Until parts(1) = "72" And parts(0) = "Reflexive" Or parts(1) = "68" And parts(0) = "Structure"
            parts = Split(sr.ReadLine, "|")
        Loop
        Dim offsettobitmapblock As Integer = parts(2)
        Dim countofbitmapelement As Integer = CInt(parts(3))

        slotIndex = 0
        bitmapIndex = 0
        placedCount = 0
        slotValue = 0
        ' Walks the offset slots of each 116-byte entry from entry + 28, placing one file per slot
        ' that is not -1. For example, with slots A, B, -1 in bitmap 0 and C in bitmap 1, files 0
        ' and 1 go into A and B, the -1 moves on to bitmap 1, and file 2 goes into C.
        For walker = 0 To fileoffsets.Length - 1
            br.BaseStream.Seek(offsettobitmapblock + 28 + (116 * bitmapIndex) + (4 * slotIndex), SeekOrigin.Begin)
            slotValue = br.ReadInt32
            ' A -1 slot ends one bitmap's list. Setting slotIndex to -1 means the increment
            ' below restarts at slot 0 of the next bitmap; the pass places no file, so it is
            ' taken again.
            If slotValue = -1 Then
                slotIndex = -1
                bitmapIndex += 1
                walker -= 1
            Else
                bw.BaseStream.Seek(offsettobitmapblock + 28 + (116 * bitmapIndex) + (4 * slotIndex), SeekOrigin.Begin)
                ' The position is written with no location flag, so a position below 0x40000000
                ' reads back as Internal.
                bw.Write(fileoffsets(placedCount))
                placedCount += 1
            End If
            slotIndex += 1
        Next

        sr.Close()
        sr = Nothing
        br.Close() : br = Nothing
        bw.Close() : bw = Nothing
        dataStream.Close()
        dataStream = Nothing
        filesinfolder = Nothing
        fileoffsets = Nothing

        ' Rereads the map, whose layout has changed.
        Map.Load()
    End Sub
    ''' <summary>
    ''' Rewrites the chunk offset slots of the exported metadata file, puts chunk data into the map,
    ''' writes the metadata back to the tag and reloads. With injectFiles False each chunk keeps its
    ''' offset and InjectChunkData writes its raw file; with injectFiles True every raw file is
    ''' copied to Map.EndOfFile plus the running length, in bitmap, then chunk, order.
    ''' </summary>
    Public Sub SaveMap(ByVal fileName As String, Optional ByVal injectFiles As Boolean = False)
        Dim tbloffset As Integer
        Dim offsettobitmapblock As Integer
        Dim parts() As Object
        Dim foldername As String = fileName.Substring(0, fileName.LastIndexOf("."))
        Dim bitmapcount As Integer
        Dim br As BinaryReader
        Dim bw As BinaryWriter
        Dim dataStream As FileStream = New FileStream(fileName, FileMode.Open)

        br = New BinaryReader(dataStream)
        bw = New BinaryWriter(dataStream)

        Dim sr As StreamReader = New StreamReader(fileName & ".data")

        tbloffset = 0
        parts = Split(sr.ReadLine, "|")
        ' Unlike ImportMapFolder, only a Reflexive line with value 72 ends this search.
        Do Until (parts(1) = "72") And (parts(0) = "Reflexive")
            parts = Split(sr.ReadLine, "|")
        Loop
        offsettobitmapblock = parts(2)

        parts = Nothing

        br.BaseStream.Seek(68, SeekOrigin.Begin)
        ' The Int32 at 68 of the metadata file is the bitmap count, the same place LoadBitmaps
        ' reads the count in the tag.
        bitmapcount = br.ReadInt32

        If injectFiles = False Then
            ' If the file lists more bitmaps than are loaded, the loaded count is written back.
            If bitmapcount > Bitmaps.Header.Count Then
                bitmapcount = Bitmaps.Header.Count
                bw.BaseStream.Seek(68, SeekOrigin.Begin)
                bw.Write(bitmapcount)
            End If
        End If

        For bitmaploop As Integer = 0 To bitmapcount - 1
            bw.BaseStream.Seek(offsettobitmapblock + 28 + (116 * bitmaploop), SeekOrigin.Begin)
            Dim fillIndex As Short

            ' All 24 bytes of the offset area, six slots, are first set to 0xFF, so every slot
            ' after the last one written reads as the -1 end marker.
            For fillIndex = 1 To 24
                bw.Write(CByte(255))
            Next

            bw.BaseStream.Seek(offsettobitmapblock + 28 + (116 * bitmaploop), SeekOrigin.Begin)

            If injectFiles = True Then
                For blockloop As Short = 0 To Bitmaps.Entries(bitmaploop).Columns - 1
                    ' tbloffset is the total length of the files before this block, over all
                    ' bitmaps. For example, with lengths 100 and 200, the third block goes at
                    ' EndOfFile + 300.
                    bw.Write(Map.EndOfFile + tbloffset)
                    tbloffset += FileLen(foldername & "\Bitmap[" & bitmaploop.ToString & "][" & blockloop.ToString & "].raw")
                Next
            Else
                For submaploop As Short = 0 To Bitmaps.Entries(bitmaploop).Columns - 1
                    ' The location flag that LoadBitmaps took off is put back, so an external chunk stays external.
                    bw.Write(CInt(Bitmaps.Entries(bitmaploop).Offsets(submaploop)) Or CInt(IIf(Bitmaps.Entries(bitmaploop).Names(submaploop) = "External Main Menu", &H40000000, IIf(Bitmaps.Entries(bitmaploop).Names(submaploop) = "External Shared", &H80000000, 0))))
                Next
            End If
        Next

        sr.Close() : sr = Nothing

        br.Close() : br = Nothing
        bw.Close() : bw = Nothing
        dataStream.Close() : dataStream = Nothing

        ' The second pass recomputes the same running total in the same bitmap and chunk order as
        ' the first pass.
        tbloffset = 0
        For bitmapindex As Integer = 0 To bitmapcount - 1
            If injectFiles = True Then
                For blockloop As Short = 0 To Bitmaps.Entries(bitmapindex).Columns - 1
                    CopyFileIntoMap(foldername & "\Bitmap[" & bitmapindex.ToString & "][" & blockloop.ToString & "].raw", Map.EndOfFile + tbloffset)
                    tbloffset += FileLen(foldername & "\Bitmap[" & bitmapindex.ToString & "][" & blockloop.ToString & "].raw")
                    UpdateFileSize()
                Next
            Else
                For submapIndex As Short = 0 To Bitmaps.Entries(bitmapindex).Columns - 1
                    InjectChunkData(foldername & "\Bitmap[" & bitmapindex.ToString & "][" & submapIndex.ToString & "].raw", bitmapindex, submapIndex)
                Next
            End If
        Next

        ' The edited metadata goes back into the tag, then LoadBitmaps rereads the table so
        ' Bitmaps matches the new slots; with injectFiles the whole map is reloaded as well, and
        ' the tag node and tag text are restored.
        WriteMetadataToMap(Bitmaps.Count, fileName, False)

        Dim savedTagText As String = GetTagTextBox().Text

        LoadBitmaps(Bitmaps.Count, True)

        If injectFiles = True Then
            LoadMap(Map.MapFile, False)

            GetTagTree().SelectedNode = Map.Tags(Bitmaps.Count).Node
            GetTagTextBox().Text = savedTagText
        End If
    End Sub

    ''' <summary>
    ''' Shifts every byte of each internal chunk in the map file by 127 - level, clamped to 0 to
    ''' 255, one byte at a time. For level 100 the shift is +27, so 240 becomes 255 and 10 becomes
    ''' 37; level 127 leaves bytes unchanged. The Blocks copies in memory are not changed.
    ''' </summary>
    Public Sub AdjustBrightness(ByVal level As Integer)
        Dim fs As New FileStream(Map.MapFile, FileMode.Open)
        Dim br As New BinaryReader(fs)
        Dim bw As New BinaryWriter(fs)
        Dim byteValue As Byte

        For Each bitmapsub As BitmapEntry In Bitmaps.Entries
            Dim l As Integer
            For l = 0 To bitmapsub.Columns - 1
                ' Chunks in mainmenu.map or shared.map are left alone, as InjectChunkData does.
                If bitmapsub.Names(l) <> "Internal" Then Continue For
                Dim m As Integer
                For m = 0 To bitmapsub.Sizes(l) - 1
                    br.BaseStream.Seek(bitmapsub.Offsets(l) + m, SeekOrigin.Begin)
                    byteValue = br.ReadByte
                    bw.BaseStream.Seek(bitmapsub.Offsets(l) + m, SeekOrigin.Begin)
                    ' Byte plus Integer is computed as Integer, so the sum cannot wrap; exactly
                    ' one of the three tests matches.
                    If byteValue + (127 - level) <= 0 Then bw.Write(CByte(0))
                    If byteValue + (127 - level) >= 255 Then bw.Write(CByte(255))
                    If byteValue + (127 - level) > 0 And byteValue + (127 - level) < 255 Then bw.Write(CByte(byteValue + (127 - level)))
                Next
            Next
        Next
        br.Close()
        br = Nothing

        bw.Close()
        bw = Nothing
        fs.Close()
        fs = Nothing
    End Sub
End Class
