' Reads and writes texture and sound chunks held in a map file and its three companion files in
' the same folder: mainmenu.map, single_player_shared.map and shared.map. The texture handlers
' open all four files and have a TagWriter load texture data. They then copy one chunk out to a
' DDS file, or in from one. GenerateMipChunks passes mip offsets and sizes to WriteBitmapOffsets.
' For sounds, LoadMapInfo fills the shared CurrentTagInfo with one tag's chunk offsets, lengths,
' location and format; RefreshDisplay, ExportChunk, ExportSound and InjectChunk all read that
' state, so LoadMapInfo must run first.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Variables for sound viewing/editing

    Private Sub ExportTexture(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveTexture.Click
        'Simple texture chunk saving method.

        Dim Bitmap As New TagWriter
        ' These are typed as Object so that the later Close calls are late-bound; until a
        ' FileStream is assigned, each one holds a plain Object.
        Dim MapStream As Object = New Object()
        Dim SharedMap As Object = New Object()
        Dim MainMenuMap As Object = New Object()
        Dim SinglePlayerSharedMap As Object = New Object()


        Try
            ' All four map files are opened up front because TexturePopulate is handed each of
            ' them. If any one is missing, the Catch ends the operation with a message.
            MapStream = New FileStream(Map.MapFile, IO.FileMode.Open)
            MainMenuMap = New FileStream(Map.MapDir & "\" & "mainmenu.map", IO.FileMode.Open)
            SinglePlayerSharedMap = New FileStream(Map.MapDir & "\" & "single_player_shared.map", IO.FileMode.Open)
            SharedMap = New FileStream(Map.MapDir & "\" & "shared.map", IO.FileMode.Open)

            GetSaveDialog().Title = "Select the file to save the texture to."
            ' Suggests the part of the tag's filename after the last backslash, plus the chunk
            ' number in brackets; "ui\hud\bar" with ChunkNumber 2 gives "bar[2].dds". With no
            ' backslash, LastIndexOf returns -1 and the whole filename is kept.
            GetSaveDialog().FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1) & "[" & ChunkNumber.ToString & "].dds"
            GetSaveDialog().Filter = "DDS Texture (*.dds)|*.dds|All Files|*.*"
            ' Cancelling the dialog writes nothing, but the map streams are still closed by the
            ' cleanup below.
            If GetSaveDialog().ShowDialog = DialogResult.OK Then
                ' FileMode.Create overwrites an existing file, and Using disposes the writer even
                ' when TexturePopulate or the extraction throws.
                Using Writer As New BinaryWriter(New FileStream(GetSaveDialog().FileName, IO.FileMode.Create))

                    ' Texture data is loaded from the tag at index Bitmaps.Count, while the
                    ' suggested file name comes from SelectedTagIndex. The chunk copied is chosen
                    ' by SelectedParentTag; ChunkNumber only appears in the file name.
                    Bitmap.TexturePopulate(MapStream, Map.Tags(Bitmaps.Count).MetaOffset, Map.MapMagic, Map.Tags(Bitmaps.Count).Filename, SharedMap, MainMenuMap, SinglePlayerSharedMap)
                    Bitmap.ExtractTextureChunk(Writer, SelectedParentTag)

                End Using
            End If
        Catch ex As Exception
            ' The error is shown and not rethrown, so the cleanup below still runs.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
        End Try

        ' Runs on every path: after success, after a cancelled dialog and after an error. Any
        ' exception raised while closing is absorbed by the empty Catch.
        Try
            MapStream.Close()
            MapStream = Nothing
            SharedMap.Close()
            SharedMap = Nothing
            SinglePlayerSharedMap.Close()
            SinglePlayerSharedMap = Nothing
            MainMenuMap.Close()
            MainMenuMap = Nothing
        Catch
        End Try

        Bitmap = Nothing

    End Sub

    ''' <summary>
    ''' Mirrors ExportTexture: the same four files are opened and the same TagWriter load is done,
    ''' but a DDS file is read and its data is written into whichever map holds the chunk.
    ''' </summary>
    Private Sub ImportTexture(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInjectTexture.Click
        'Simple texture chunk injection method.

        Dim Bitmap As New TagWriter
        Dim MapStream As Object = New Object()
        Dim SharedMap As Object = New Object()
        Dim MainMenuMap As Object = New Object()
        Dim SinglePlayerSharedMap As Object = New Object()
        ' Stays a plain Object when the dialog is cancelled, and becomes a BinaryWriter over one
        ' of the map streams once the target file is known.
        Dim Writer As Object = New Object()


        Try
            MapStream = New FileStream(Map.MapFile, IO.FileMode.Open)
            MainMenuMap = New FileStream(Map.MapDir & "\" & "mainmenu.map", IO.FileMode.Open)
            SinglePlayerSharedMap = New FileStream(Map.MapDir & "\" & "single_player_shared.map", IO.FileMode.Open)
            SharedMap = New FileStream(Map.MapDir & "\" & "shared.map", IO.FileMode.Open)

            ' Proposes the same name that the export would have produced, so a file saved by
            ' ExportTexture is preselected.
            GetOpenDialog().Title = "Select the file to save the texture to."
            GetOpenDialog().FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1) & "[" & ChunkNumber.ToString & "].dds"
            GetOpenDialog().Filter = "DDS Texture (*.dds)|*.dds|All Files|*.*"
            If GetOpenDialog().ShowDialog = DialogResult.OK Then
                ' InjectTextureChunk reads the DDS data through this reader, which is closed after
                ' the injection.
                Dim Reader As New BinaryReader(New FileStream(GetOpenDialog().FileName, IO.FileMode.Open))

                Bitmap.TexturePopulate(MapStream, Map.Tags(Bitmaps.Count).MetaOffset, Map.MapMagic, Map.Tags(Bitmaps.Count).Filename, SharedMap, MainMenuMap, SinglePlayerSharedMap)

                ' The tests run in order: shared, then single-player shared, then main menu, and
                ' otherwise the map itself. The first that holds picks the stream. Every branch
                ' seeks to the first offset of the Bitmaps entry for SelectedParentTag before
                ' injecting.
                If Bitmap.TextureData.Chunks(SelectedParentTag).IsInShared() Then
                    Writer = New BinaryWriter(SharedMap)
                    Writer.BaseStream.Seek(Bitmaps.Entries(SelectedParentTag).Offsets(0), IO.SeekOrigin.Begin)
                    Bitmap.InjectTextureChunk(Reader, Writer, SelectedParentTag)
                ElseIf Bitmap.TextureData.Chunks(SelectedParentTag).IsInSinglePlayerShared() Then
                    Writer = New BinaryWriter(SinglePlayerSharedMap)
                    Writer.BaseStream.Seek(Bitmaps.Entries(SelectedParentTag).Offsets(0), IO.SeekOrigin.Begin)
                    Bitmap.InjectTextureChunk(Reader, Writer, SelectedParentTag)
                ElseIf Bitmap.TextureData.Chunks(SelectedParentTag).IsInMainMenu() Then
                    Writer = New BinaryWriter(MainMenuMap)
                    Writer.BaseStream.Seek(Bitmaps.Entries(SelectedParentTag).Offsets(0), IO.SeekOrigin.Begin)
                    Bitmap.InjectTextureChunk(Reader, Writer, SelectedParentTag)
                Else
                    Writer = New BinaryWriter(MapStream)
                    Writer.BaseStream.Seek(Bitmaps.Entries(SelectedParentTag).Offsets(0), IO.SeekOrigin.Begin)
                    Bitmap.InjectTextureChunk(Reader, Writer, SelectedParentTag)
                End If

                ' Closed here only when the dialog was accepted and the injection returned
                ' normally.
                Reader.Close()
                Reader = Nothing
            End If
        Catch ex As Exception
            ' A missing map file or a failed write stops the job with a message; bytes written
            ' before the failure stay.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
        End Try

        Try
            MapStream.Close()
            MapStream = Nothing
            SharedMap.Close()
            SharedMap = Nothing
            SinglePlayerSharedMap.Close()
            SinglePlayerSharedMap = Nothing
            MainMenuMap.Close()
            MainMenuMap = Nothing
            ' BinaryWriter writes straight to its FileStream, so the bytes reach disk when the map
            ' streams above are closed. Closing Writer then closes its stream a second time.
            Writer.Close()
            Writer = Nothing

        Catch
        End Try

        Bitmap = Nothing

    End Sub

    ''' <summary>
    ''' For each bitmap entry, either derives mip offsets and sizes from the pixel dimensions or
    ''' resends the stored sizes, depending on how the track bar value compares with the entry's
    ''' Columns.
    ''' </summary>
    Private Sub GenerateMipChunks(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveBitmapLod.Click
        Dim Permutation As Integer = GetBitmapLodTrackBar().Value
        Dim SoundIndex As Integer
        Dim Width As Integer
        Dim Height As Integer
        Dim Size As Integer
        Dim Offset As Integer
        Dim Counter As Integer
        Dim MipMap As Integer

        For SoundIndex = 0 To Bitmaps.Header.Count - 1
            ' Permutation below Columns takes the computed path; Permutation equal to or above
            ' Columns resends stored sizes.
            If Permutation < Bitmaps.Entries(SoundIndex).Columns Then
                'Beginning Zero Value
                Width = Bitmaps.Entries(SoundIndex).PixelWidth
                Height = Bitmaps.Entries(SoundIndex).PixelHeight
                Size = Width * Height * 4
                ' The running Offset starts at chunk 0. Each level Counter is placed right after
                ' levels 0 to Counter-1, packed back to back, and its size is a quarter of the
                ' level before. With 256 by 128 and depth 1, the second write gives size 2048 at
                ' Offset + 32768 + 8192.
                Offset = Bitmaps.Entries(SoundIndex).Offsets(0)

                ' Runs Permutation - 1 times, and not at all when Permutation is 1 or less. With
                ' 256 by 128 and PixelDepth 1, the first write gives size 8192 at Offset + 32768.
                ' Each pass halves Width and Height with floating-point division, and storing the
                ' result in an Integer rounds half to even, so 5 becomes 2 and 3 becomes 2.
                For Counter = 1 To Permutation - 1
                    'Beginning Counter Value
                    WriteBitmapOffsets(SoundIndex, Counter, CInt((Width / 2) * (Height / 2) * Bitmaps.Entries(SoundIndex).PixelDepth), (Width * Height * Bitmaps.Entries(SoundIndex).PixelDepth) + Offset)
                    'End Counter
                    Offset += Width * Height * Bitmaps.Entries(SoundIndex).PixelDepth
                    Width = Width / 2
                    Height = Height / 2
                    'End Each Block Loop
                Next

            Else
                ' The start index depends on Permutation and the end index on Columns. Permutation
                ' 4 with Columns 4 resends levels 2 and 3; Permutation 6 with Columns 2 resends
                ' levels 0 and 1.
                For MipMap = 6 - Permutation To Bitmaps.Entries(SoundIndex).Columns - 1
                    'Beginning Final Counter Value

                    WriteBitmapOffsets(SoundIndex, MipMap, Bitmaps.Entries(SoundIndex).Sizes(MipMap), -1)

                Next
                'End remaining blocks, end last block!
            End If
            'End each map
        Next
        'End total sounds
    End Sub

    ''' <summary>
    ''' Acts only when the chunk's name is "Internal"; otherwise nothing is written and the
    ''' function returns 0. The return value is the length of the source file, not the number of
    ''' bytes written.
    ''' </summary>
    Public Function InjectChunkData(ByVal SourcePath As String, ByVal BlockIndex As Integer, ByVal PermutationIndex As Short) As Long

        If Bitmaps.Entries(BlockIndex).Names(PermutationIndex) = "Internal" Then
            ' The map is opened in place, so the write below changes its bytes directly.
            Dim MapInject As New FileStream(Map.MapFile, FileMode.Open)
            Dim MapExtract As New FileStream(SourcePath, FileMode.Open)
            Dim Reader As New BinaryReader(MapExtract)
            Dim Writer As New BinaryWriter(MapInject)

            Writer.BaseStream.Seek(Bitmaps.Entries(BlockIndex).Offsets(PermutationIndex), IO.SeekOrigin.Begin)
            ' Reads from the start of the source file. ReadBytes stops at end of file, so a source
            ' shorter than Sizes(PermutationIndex) writes only what it holds, and the rest of the
            ' slot keeps its old bytes.
            Writer.Write(Reader.ReadBytes(Bitmaps.Entries(BlockIndex).Sizes(PermutationIndex)))
            Dim FileLength As Long = MapExtract.Length

            Reader.Close()
            MapInject.Close()
            Writer.Close()
            MapExtract.Close()
            Writer = Nothing
            MapExtract = Nothing
            Reader = Nothing
            MapInject = Nothing

            Return FileLength
        End If
    End Function

    Public Sub LoadMapInfo(ByVal TagIndex As Integer, Optional ByVal SmartLoad As Boolean = True)
        Dim Reader As BinaryReader
        Dim SoundBlock As Functions.Functions.Reflexive
        Dim MapStream As FileStream
        Dim SoundChunk As Functions.Functions.Reflexive
        Dim SoundPermutation As Functions.Functions.Reflexive

        Dim StoredOffset As Long
        Dim ChunkIndex As Short
        Dim PermutationCounter As Short

        ' The chunk tree is emptied while it still matches CurrentTagInfo: under Mono, Clear moves
        ' the selection and raises AfterSelect, which sets SelectedChunk and shows that chunk.
        If SmartLoad = True Then GetSoundChunksTree().Nodes.Clear()
        ' CurrentTagInfo is emptied before the reads below fill it, so no value from the
        ' previously loaded tag survives.
        CurrentTagInfo = Nothing
        MapStream = New FileStream(Map.MapFile, FileMode.Open)
        Reader = New BinaryReader(MapStream)

        SoundBlock.Size = 12
        ' The three reflexives are always read from the last tag's meta, at +32, +40 and +64,
        ' whatever TagIndex is. Only the header read at TagIndex changes between calls.
        SoundBlock.Location = Map.Tags(Map.TagCount - 1).MetaOffset + 32
        SoundPermutation.Size = 16
        SoundPermutation.Location = Map.Tags(Map.TagCount - 1).MetaOffset + 40
        SoundChunk.Size = 12
        SoundChunk.Location = Map.Tags(Map.TagCount - 1).MetaOffset + 64


        ' The header is 20 bytes: a 4-byte Id, four single bytes (Flags, Type, Pad, Mode), a
        ' 2-byte Index, two single bytes (Alpha, Green), then the 4-byte Offset and Length.
        Reader.BaseStream.Seek(Map.Tags(TagIndex).MetaOffset, IO.SeekOrigin.Begin)
        CurrentTagInfo.Id = Reader.ReadInt32
        CurrentTagInfo.Flags = Reader.ReadByte
        CurrentTagInfo.Type = Reader.ReadByte
        CurrentTagInfo.Pad = Reader.ReadByte
        CurrentTagInfo.Mode = Reader.ReadByte
        CurrentTagInfo.Index = Reader.ReadInt16
        CurrentTagInfo.Alpha = Reader.ReadByte
        CurrentTagInfo.Green = Reader.ReadByte
        CurrentTagInfo.Offset = Reader.ReadInt32
        CurrentTagInfo.Length = Reader.ReadInt32

        Reader.BaseStream.Seek(SoundBlock.Location, IO.SeekOrigin.Begin)
        ' Each reflexive holds a count followed by a stored pointer. Subtracting MapMagic turns
        ' the pointer into the file position used by the seeks below.
        SoundBlock.Count = Reader.ReadInt32
        SoundBlock.Offset = Reader.ReadInt32 - Map.MapMagic

        Reader.BaseStream.Seek(SoundPermutation.Location, IO.SeekOrigin.Begin)
        SoundPermutation.Count = Reader.ReadInt32
        SoundPermutation.Offset = Reader.ReadInt32 - Map.MapMagic

        Reader.BaseStream.Seek(SoundChunk.Location, IO.SeekOrigin.Begin)
        SoundChunk.Count = Reader.ReadInt32
        SoundChunk.Offset = Reader.ReadInt32 - Map.MapMagic


        ' Index selects a 12-byte block entry, and Range.Start and Range.Length are read 8 bytes
        ' into it; Index 5 reads at SoundBlock.Offset + 60 + 8.
        Reader.BaseStream.Seek(SoundBlock.Offset + (SoundBlock.Size * CurrentTagInfo.Index) + 8, IO.SeekOrigin.Begin)
        CurrentTagInfo.Range.Start = Reader.ReadInt16
        CurrentTagInfo.Range.Length = Reader.ReadInt16

        ' Range.Start selects a 16-byte permutation entry, and Min and Max are read 12 bytes into
        ' it; Start 2 reads at SoundPermutation.Offset + 44. Min then acts as the first chunk
        ' entry and Max as the chunk count.
        Reader.BaseStream.Seek(SoundPermutation.Offset + (SoundPermutation.Size * CurrentTagInfo.Range.Start) + 12, IO.SeekOrigin.Begin)
        CurrentTagInfo.Range.Min = Reader.ReadInt16
        CurrentTagInfo.Range.Max = Reader.ReadInt16

        ' ReDim with Max gives Max + 1 elements, but the loop fills only 0 to Max - 1, so the last
        ' element stays zero. With Max 0 the loop does not run, and each array holds a single
        ' zero.
        ReDim CurrentTagInfo.Part.Lengths(CurrentTagInfo.Range.Max)
        ReDim CurrentTagInfo.Part.Offsets(CurrentTagInfo.Range.Max)
        ReDim CurrentTagInfo.Range.Values(CurrentTagInfo.Range.Max)


        For ChunkIndex = 0 To CurrentTagInfo.Range.Max - 1
            ' Entries are 12 bytes each, starting at entry Min: a 4-byte offset followed by a
            ' 2-byte length. With Min 3 and ChunkIndex 2, the entry sits at SoundChunk.Offset + 36 +
            ' 24.
            CurrentTagInfo.Range.Values(ChunkIndex) = SoundChunk.Offset + (SoundChunk.Size * CurrentTagInfo.Range.Min) + (ChunkIndex * 12)
            Reader.BaseStream.Seek(CurrentTagInfo.Range.Values(ChunkIndex), IO.SeekOrigin.Begin)
            StoredOffset = Reader.ReadUInt32

            CurrentTagInfo.Part.Lengths(ChunkIndex) = Reader.ReadUInt16

            ' The L suffix keeps these literals positive Long values; a plain &H80000000 would be
            ' a negative Integer. The high bits pick the file and are removed from the offset:
            ' 0x80001000 gives 0x1000 External Shared, 0x40000200 gives 0x200 External Main Menu.
            ' Material is overwritten on each pass, so the last chunk's location holds for the
            ' whole sound.
            If StoredOffset >= &H80000000L Then
                CurrentTagInfo.Part.Offsets(ChunkIndex) = StoredOffset - &H80000000L
                CurrentTagInfo.Part.Material = "External Shared"
            ElseIf StoredOffset >= &H40000000L Then
                CurrentTagInfo.Part.Offsets(ChunkIndex) = StoredOffset - &H40000000L
                CurrentTagInfo.Part.Material = "External Main Menu"
            Else
                CurrentTagInfo.Part.Offsets(ChunkIndex) = StoredOffset
                CurrentTagInfo.Part.Material = "Internal"
            End If
        Next

        'End full array offset chunk size load.

        Select Case CurrentTagInfo.Flags
            ' Part.ChannelCount is shown as "Channels:" and passed to
            ' SetFormat. Flags 0 gives one channel, 1 gives two, 2 and 3 give two channels of
            ' Windows Media Audio, and anything else gives 0.
            Case Is = 0
                CurrentTagInfo.Part.ChannelCount = 1
                CurrentTagInfo.Part.Name = "Xbox ADPCM"

            Case Is = 1
                CurrentTagInfo.Part.ChannelCount = 2
                CurrentTagInfo.Part.Name = "Xbox ADPCM"

            Case Is = 2, 3
                CurrentTagInfo.Part.ChannelCount = 2
                CurrentTagInfo.Part.Name = "Windows Media Audio"

            Case Else
                CurrentTagInfo.Part.ChannelCount = 0
                CurrentTagInfo.Part.Name = "Unknown"

        End Select

        Reader.Close()
        MapStream.Close()
        Reader = Nothing
        MapStream = Nothing

        CurrentTagInfo.Part.PartSize = 0
        ' PartSize is the sum of every chunk length; lengths 1000, 2000 and 500 give 3500.
        ' RefreshDisplay shows this total, and ExportSound passes it to the wave header.
        For PermutationCounter = 0 To CurrentTagInfo.Range.Max - 1
            CurrentTagInfo.Part.PartSize = CurrentTagInfo.Part.PartSize + CurrentTagInfo.Part.Lengths(PermutationCounter)

        Next

        ' With SmartLoad False only CurrentTagInfo is filled, and the tree and labels keep showing
        ' what they showed before.
        If SmartLoad = True Then
            RefreshDisplay(True)
        End If


    End Sub

    ''' <summary>
    ''' With RedoMap True, the view resets to chunk 0 and one tree node is added per chunk. The
    ''' nodes are added without clearing the tree, so the caller empties it first, as LoadMapInfo
    ''' does when SmartLoad is True.
    ''' </summary>
    Public Sub RefreshDisplay(Optional ByVal RedoMap As Boolean = True)


        If RedoMap = True Then
            SelectedChunk = 0
            GetSoundNameLabel().Text = Map.Tags(SelectedTagIndex).Filename
            GetSoundChannelsLabel().Text = "Channels: " & CurrentTagInfo.Part.ChannelCount
            GetCombinedSizeLabel().Text = "Total Size: " & CurrentTagInfo.Part.PartSize.ToString
            GetSoundFormatLabel().Text = "Format: " & CurrentTagInfo.Part.Name
            GetSoundMapLabel().Text = "Map: " & CurrentTagInfo.Part.Material
            ' The offset is shown in hex and the size in decimal. Index 0 exists even when Max is
            ' 0, because ReDim always leaves at least one element.
            GetSoundOffsetTextBox().Text = Hex(CurrentTagInfo.Part.Offsets(SelectedChunk))
            GetSoundSizeTextBox().Text = CurrentTagInfo.Part.Lengths(SelectedChunk)
            Dim BoxCounter As Short
            Dim SoundBox As TreeNode

            For BoxCounter = 0 To CurrentTagInfo.Range.Max - 1
                SoundBox = New TreeNode
                ' The node's Tag holds the zero-based chunk index, while its text counts from 1.
                SoundBox.Tag = BoxCounter
                SoundBox.Text = "Sound Chunk " & (BoxCounter + 1).ToString

                GetSoundChunksTree().Nodes.Add(SoundBox)
            Next

        Else
            ' Only the offset and size boxes are refreshed for the current SelectedChunk; labels
            ' and tree stay as they are.
            GetSoundOffsetTextBox().Text = Hex(CurrentTagInfo.Part.Offsets(SelectedChunk))
            GetSoundSizeTextBox().Text = CurrentTagInfo.Part.Lengths(SelectedChunk)

        End If


    End Sub

    ''' <summary>
    ''' The output file is created before the location is checked, so an unknown location still
    ''' leaves an empty file. Each branch reads Lengths(BlockIndex) bytes from Offsets(BlockIndex)
    ''' in the file matching Material.
    ''' </summary>
    Public Sub ExportChunk(ByVal OutputPath As String, ByVal BlockIndex As Integer, Optional ByVal MakeRiffWave As Boolean = False)
        Dim SimpleWriter As New FileStream(OutputPath, FileMode.Create)
        Dim Writer As New BinaryWriter(SimpleWriter)

        Select Case CurrentTagInfo.Part.Material
            Case Is = "Internal"
                Dim Reader As BinaryReader
                Dim MapExtract As New FileStream(Map.MapFile, FileMode.Open)
                Dim WaveHeader As WaveHeaderWriter
                Reader = New BinaryReader(MapExtract)

                'RIFF Stuff
                Reader.BaseStream.Seek(CurrentTagInfo.Part.Offsets(BlockIndex), IO.SeekOrigin.Begin)

                If MakeRiffWave = True Then
                    ' The optional header goes in before the raw bytes and is given this chunk's
                    ' length, the channel count and 44100.
                    WaveHeader.SetFormat(CurrentTagInfo.Part.Lengths(BlockIndex), CurrentTagInfo.Part.ChannelCount, 44100)
                    WaveHeader.WriteHeader(Writer)
                End If
                Writer.Write(Reader.ReadBytes(CurrentTagInfo.Part.Lengths(BlockIndex)))

                Reader.Close()
                MapExtract.Close()
                Reader = Nothing
                MapExtract = Nothing


            Case Is = "External Shared"
                ' A map type other than Campaign or Multiplayer matches no case, so nothing is
                ' written and no message is shown.
                Select Case Map.MapType
                    Case Is = "Campaign"
                        Dim Reader As BinaryReader
                        Dim MapStream As New FileStream(Map.MapDir & "\" & "single_player_shared.map", FileMode.Open)
                        Dim WaveHeader As WaveHeaderWriter
                        Reader = New BinaryReader(MapStream)

                        Reader.BaseStream.Seek(CurrentTagInfo.Part.Offsets(BlockIndex), IO.SeekOrigin.Begin)
                        If MakeRiffWave = True Then
                            WaveHeader.SetFormat(CurrentTagInfo.Part.Lengths(BlockIndex), CurrentTagInfo.Part.ChannelCount, 44100)
                            WaveHeader.WriteHeader(Writer)
                        End If
                        Writer.Write(Reader.ReadBytes(CurrentTagInfo.Part.Lengths(BlockIndex)))

                        Reader.Close()
                        MapStream.Close()
                        Reader = Nothing
                        MapStream = Nothing

                    Case Is = "Multiplayer"
                        Dim Reader As BinaryReader
                        Dim MapStream As New FileStream(Map.MapDir & "\" & "shared.map", FileMode.Open)
                        Dim WaveHeader As WaveHeaderWriter
                        Reader = New BinaryReader(MapStream)

                        Reader.BaseStream.Seek(CurrentTagInfo.Part.Offsets(BlockIndex), IO.SeekOrigin.Begin)
                        If MakeRiffWave = True Then
                            WaveHeader.SetFormat(CurrentTagInfo.Part.Lengths(BlockIndex), CurrentTagInfo.Part.ChannelCount, 44100)
                            WaveHeader.WriteHeader(Writer)
                        End If
                        Writer.Write(Reader.ReadBytes(CurrentTagInfo.Part.Lengths(BlockIndex)))

                        Reader.Close()
                        MapStream.Close()
                        Reader = Nothing
                        MapStream = Nothing
                End Select


            Case Is = "External Main Menu"
                Dim Reader As BinaryReader
                Dim MapStream As New FileStream(Map.MapDir & "\" & "mainmenu.map", FileMode.Open)
                Dim WaveHeader As WaveHeaderWriter
                Reader = New BinaryReader(MapStream)

                Reader.BaseStream.Seek(CurrentTagInfo.Part.Offsets(BlockIndex), IO.SeekOrigin.Begin)
                If MakeRiffWave = True Then
                    WaveHeader.SetFormat(CurrentTagInfo.Part.Lengths(BlockIndex), CurrentTagInfo.Part.ChannelCount, 44100)
                    WaveHeader.WriteHeader(Writer)
                End If
                Writer.Write(Reader.ReadBytes(CurrentTagInfo.Part.Lengths(BlockIndex)))

                Reader.Close()
                MapStream.Close()
                Reader = Nothing
                MapStream = Nothing

            Case Else
                MsgBox("Unknown sound/map type.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Sound Editor")
        End Select

        Writer.Close()
        SimpleWriter.Close()
        Writer = Nothing
        SimpleWriter = Nothing
    End Sub

    ''' <summary>
    ''' The file that holds the sound's chunks: this map for Internal, mainmenu.map for External Main
    ''' Menu, and for External Shared single_player_shared.map on a Campaign map or shared.map on a
    ''' Multiplayer one. Any other case gives "". ExportSound reads this file; InjectSound and
    ''' InjectChunk write into it.
    ''' </summary>
    Private Function SoundFile() As String
        Select Case CurrentTagInfo.Part.Material
            Case Is = "Internal"
                Return Map.MapFile
            Case Is = "External Shared"
                ' MapType must equal "Campaign" or "Multiplayer" exactly; any other value falls
                ' through to the empty result.
                If Map.MapType = "Campaign" Then Return Map.MapDir & "\" & "single_player_shared.map"
                If Map.MapType = "Multiplayer" Then Return Map.MapDir & "\" & "shared.map"
            Case Is = "External Main Menu"
                Return Map.MapDir & "\" & "mainmenu.map"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' All chunks are written back to back, in index order, from the one file SoundFile gives.
    ''' </summary>
    Public Sub ExportSound(ByVal OutputPath As String, Optional ByVal MakeRiffWave As Boolean = False)
        Dim SimpleWriter As New FileStream(OutputPath, FileMode.Create)
        Dim Writer As New BinaryWriter(SimpleWriter)

        Select Case CurrentTagInfo.Part.Material
            Case Is = "Internal", "External Shared", "External Main Menu"
                ' An External Shared sound of a map neither Campaign nor Multiplayer has no file, and
                ' nothing is read.
                If SoundFile() = "" Then Exit Select
                Dim Reader As BinaryReader
                Dim MapExtract As New FileStream(SoundFile(), FileMode.Open)
                Dim WaveHeader As WaveHeaderWriter
                Dim SoundCounter As Short
                Reader = New BinaryReader(MapExtract)

                If MakeRiffWave = True Then
                    ' The header is sized with PartSize, the total of all chunks, because all of
                    ' them follow it.
                    WaveHeader.SetFormat(CurrentTagInfo.Part.PartSize, CurrentTagInfo.Part.ChannelCount, 44100)
                    WaveHeader.WriteHeader(Writer)
                End If

                ' Each chunk is read from its own offset, so the chunks need not be contiguous in
                ' the map; the output packs them one after another.
                For SoundCounter = 0 To CurrentTagInfo.Range.Max - 1
                    Reader.BaseStream.Seek(CurrentTagInfo.Part.Offsets(SoundCounter), IO.SeekOrigin.Begin)
                    Writer.Write(Reader.ReadBytes(CurrentTagInfo.Part.Lengths(SoundCounter)))
                Next


                Reader.Close()
                MapExtract.Close()
                Reader = Nothing
                MapExtract = Nothing

            Case Else
                MsgBox("Unknown sound/map type.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Sound Editor")
        End Select

        Writer.Close()
        SimpleWriter.Close()
        Writer = Nothing
        SimpleWriter = Nothing

    End Sub

    Public Sub InjectChunk(ByVal SourcePath As String, ByVal BlockIndex As Integer)
        Dim Reader As BinaryReader
        Dim Writer As BinaryWriter
        Dim FileLength As Long
        Dim RIFFString As String
        Dim SoundBlockStream As New FileStream(SourcePath, FileMode.Open)
        ' The target is the file SoundFile gives. An empty path makes the FileStream constructor
        ' throw, so nothing is written.
        Dim MapStream As New FileStream(SoundFile(), FileMode.Open)
        Reader = New BinaryReader(SoundBlockStream)
        Writer = New BinaryWriter(MapStream)

        ' The first four bytes are read as ASCII. For a "RIFF" file the data is taken from byte 48
        ' and those 48 bytes are left out of the length, so a 10048-byte file yields 10000 bytes.
        ' Any other file is used whole, from byte 0.
        RIFFString = System.Text.Encoding.ASCII.GetString(Reader.ReadBytes(4))

        'Quick statement just to make sure that this is a RIFF-style sample.
        If RIFFString = "RIFF" Then
            Reader.BaseStream.Seek(48, IO.SeekOrigin.Begin)
            FileLength = SoundBlockStream.Length - 48
        Else
            Reader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            FileLength = SoundBlockStream.Length
        End If


        ' Larger data is either truncated to the slot or the injection is dropped, as the user
        ' chooses; a slot of 4000 with 5000 bytes and Yes writes 4000. Smaller data is written as
        ' it is, and the rest of the slot keeps its old bytes.
        If FileLength > CurrentTagInfo.Part.Lengths(BlockIndex) Then
            If MsgBox("The chunk being injected is larger than the current chunk. Would you like it to be truncated to fit the alotted space?", MsgBoxStyle.YesNo, "Sound Injector") = MsgBoxResult.Yes Then
                FileLength = CurrentTagInfo.Part.Lengths(BlockIndex)
            Else
                Reader.Close()
                Writer.Close()
                SoundBlockStream.Close()
                MapStream.Close()
                Exit Sub
            End If
        End If

        ' The offset already has its location bits removed by LoadMapInfo, so it points straight
        ' into the file that SoundFile names.
        Writer.BaseStream.Seek(CurrentTagInfo.Part.Offsets(BlockIndex), IO.SeekOrigin.Begin)
        Writer.Write(Reader.ReadBytes(FileLength))


        Reader.Close()
        Writer.Close()
        SoundBlockStream.Close()
        MapStream.Close()
        Reader = Nothing
        Writer = Nothing
        SoundBlockStream = Nothing
        MapStream = Nothing

    End Sub


End Class
