''' <summary>
''' Reads the bitmap entries of a bitm tag from the map streams it is given, decodes a bitmap's first
''' chunk into the picture box set with SetPictureBox, and saves or loads that chunk as a .dds file.
''' </summary>
Public Class TagWriter
    Public TextureData As New TextureInfo
    Private _pictureBox As PictureBox
    Private ReadOnly _infoLabel As New Label

    ' The names in the order ShowBitmapFormatInfo explains them, and the bitmap format code of
    ' each: the Int16 at +12 of the entry (FormatCode in BitmapEntry), after width, height, depth and type.
    Public Shared ReadOnly FormatNames() As String = {"DXT1", "DXT2/DXT3", "DXT4/DXT5", "P8", "A8R8G8B8", "X8R8G8B8", "R5G6B5", "A1R5G5B5", "A4R4G4B4", "A8", "Y8", "AY8", "A8Y8"}
    Private Shared ReadOnly FormatCodes() As Integer = {14, 15, 16, 17, 11, 10, 6, 8, 9, 0, 1, 2, 3}

    ' The DDS pixel format of each code above: flags, FourCC, bits per pixel and the R, G, B, A masks.
    Private Shared ReadOnly DdsFormats()() As Integer = { _
        New Integer() {&H4, &H31545844, 0, 0, 0, 0, 0}, _
        New Integer() {&H4, &H33545844, 0, 0, 0, 0, 0}, _
        New Integer() {&H4, &H35545844, 0, 0, 0, 0, 0}, _
        New Integer() {&H20000, 0, 8, &HFF, 0, 0, 0}, _
        New Integer() {&H41, 0, 32, &HFF0000, &HFF00, &HFF, &HFF000000}, _
        New Integer() {&H40, 0, 32, &HFF0000, &HFF00, &HFF, 0}, _
        New Integer() {&H40, 0, 16, &HF800, &H7E0, &H1F, 0}, _
        New Integer() {&H41, 0, 16, &H7C00, &H3E0, &H1F, &H8000}, _
        New Integer() {&H41, 0, 16, &HF00, &HF0, &HF, &HF000}, _
        New Integer() {&H2, 0, 8, 0, 0, 0, &HFF}, _
        New Integer() {&H20000, 0, 8, &HFF, 0, 0, 0}, _
        New Integer() {&H20000, 0, 8, &HFF, 0, 0, 0}, _
        New Integer() {&H20001, 0, 16, &HFF, 0, 0, &HFF00}}

    Public Class TextureInfo
        Public Chunks() As TextureChunk
    End Class

    ''' <summary>
    ''' One bitmap of the tag. The location tests describe its first chunk, the one that ShowBitmap,
    ''' ExtractTextureChunk and InjectTextureChunk use.
    ''' </summary>
    Public Class TextureChunk
        Public Entry As MainForm.BitmapEntry
        Public IsCampaign As Boolean
        Public Source As IO.Stream

        Public Function IsInShared() As Boolean
            Return Entry.Names(0) = "External Shared" AndAlso Not IsCampaign
        End Function

        Public Function IsInSinglePlayerShared() As Boolean
            Return Entry.Names(0) = "External Shared" AndAlso IsCampaign
        End Function

        Public Function IsInMainMenu() As Boolean
            Return Entry.Names(0) = "External Main Menu"
        End Function

        Public Function Format() As Integer
            Return Array.IndexOf(FormatCodes, CInt(Entry.FormatCode))
        End Function

        Public Function ReadBytes() As Byte()
            Return MainForm.ReadChunk(New IO.BinaryReader(Source), Entry.Offsets(0), Entry.Sizes(0))
        End Function
    End Class

    Public Sub SetPictureBox(ByVal box As PictureBox)
        _pictureBox = box
    End Sub

    Public Function GetInfoLabel() As Label
        Return _infoLabel
    End Function

    Public Sub LoadBitmap(ByVal map As IO.Stream, ByVal metaOffset As Long, ByVal magic As Long, ByVal tagName As String, ByVal sharedMap As IO.Stream, ByVal mainMenuMap As IO.Stream, ByVal singlePlayerSharedMap As IO.Stream)
        TexturePopulate(map, metaOffset, magic, tagName, sharedMap, mainMenuMap, singlePlayerSharedMap)
    End Sub

    ''' <summary>
    ''' Shared chunks of a Campaign map (type byte 0, at 0x140 in a version 8 map and at 0x60 in the
    ''' others, as HaloMapStruct.Load reads it) are in single_player_shared.map; those of any other
    ''' map are in shared.map.
    ''' </summary>
    Public Sub TexturePopulate(ByVal map As IO.Stream, ByVal metaOffset As Long, ByVal magic As Long, ByVal tagName As String, ByVal sharedMap As IO.Stream, ByVal mainMenuMap As IO.Stream, ByVal singlePlayerSharedMap As IO.Stream)
        Dim reader As New IO.BinaryReader(map)
        Dim bitmaps As New MainForm.BspCollection
        Dim campaign As Boolean
        Dim i As Integer

        reader.BaseStream.Seek(4, IO.SeekOrigin.Begin)
        reader.BaseStream.Seek(CLng(IIf(reader.ReadInt16() = 8, &H140, &H60)), IO.SeekOrigin.Begin)
        campaign = (reader.ReadByte() = 0)

        reader.BaseStream.Seek(metaOffset + 68, IO.SeekOrigin.Begin)
        bitmaps.Header.Count = reader.ReadInt32()
        bitmaps.Header.Offset = reader.ReadInt32() - magic
        bitmaps.Header.Size = 116
        MainForm.ReadBitmapEntries(reader, bitmaps)

        ReDim TextureData.Chunks(bitmaps.Header.Count - 1)
        For i = 0 To bitmaps.Header.Count - 1
            TextureData.Chunks(i) = New TextureChunk
            TextureData.Chunks(i).Entry = bitmaps.Entries(i)
            TextureData.Chunks(i).IsCampaign = campaign
            If TextureData.Chunks(i).IsInShared() Then
                TextureData.Chunks(i).Source = sharedMap
            ElseIf TextureData.Chunks(i).IsInSinglePlayerShared() Then
                TextureData.Chunks(i).Source = singlePlayerSharedMap
            ElseIf TextureData.Chunks(i).IsInMainMenu() Then
                TextureData.Chunks(i).Source = mainMenuMap
            Else
                TextureData.Chunks(i).Source = map
            End If
        Next
    End Sub

    ''' <summary>
    ''' Width and height are the Int16s at +4 and +6 of the entry (PixelWidth and PixelHeight), as
    ''' GenerateMipChunks takes them.
    ''' </summary>
    Public Sub ShowBitmap(ByVal bitmapIndex As Integer)
        Dim chunk As TextureChunk = TextureData.Chunks(bitmapIndex)
        _infoLabel.Text = FormatNames(chunk.Format())
        _pictureBox.Image = Decode(chunk.ReadBytes(), chunk.Entry.PixelWidth, chunk.Entry.PixelHeight, chunk.Format())
    End Sub

    Public Sub ExtractTextureChunk(ByVal writer As IO.BinaryWriter, ByVal bitmapIndex As Integer)
        Dim chunk As TextureChunk = TextureData.Chunks(bitmapIndex)
        Dim pf() As Integer = DdsFormats(chunk.Format())
        Dim width As Integer = chunk.Entry.PixelWidth
        Dim height As Integer = chunk.Entry.PixelHeight
        Dim i As Integer

        writer.Write(&H20534444)                      ' "DDS "
        writer.Write(124)
        If pf(1) <> 0 Then
            ' Caps, height, width, pixel format and linear size; one 8 or 16 byte block per 4x4 pixels.
            writer.Write(&H81007) : writer.Write(height) : writer.Write(width)
            writer.Write(Math.Max(1, (width + 3) \ 4) * Math.Max(1, (height + 3) \ 4) * CInt(IIf(chunk.Format() = 0, 8, 16)))
        Else
            ' Caps, height, width, pixel format and pitch.
            writer.Write(&H100F) : writer.Write(height) : writer.Write(width)
            writer.Write(width * pf(2) \ 8)
        End If
        For i = 1 To 13                               ' depth, mipmap count, 11 reserved
            writer.Write(0)
        Next
        writer.Write(32)
        For i = 0 To 6
            writer.Write(pf(i))
        Next
        writer.Write(&H1000)                          ' caps: texture
        For i = 1 To 4                                ' caps2, caps3, caps4, reserved
            writer.Write(0)
        Next
        writer.Write(chunk.ReadBytes())
    End Sub

    ''' <summary>
    ''' Copies the data after the 128-byte DDS header to the writer's position, at most the chunk's
    ''' size, so a larger file does not run into the data that follows the chunk.
    ''' </summary>
    Public Sub InjectTextureChunk(ByVal reader As IO.BinaryReader, ByVal writer As IO.BinaryWriter, ByVal bitmapIndex As Integer)
        reader.BaseStream.Seek(128, IO.SeekOrigin.Begin)
        writer.Write(reader.ReadBytes(TextureData.Chunks(bitmapIndex).Entry.Sizes(0)))
    End Sub

    Private Shared Function Decode(ByVal data() As Byte, ByVal width As Integer, ByVal height As Integer, ByVal format As Integer) As Bitmap
        Dim pixels(width * height - 1) As Integer
        Dim bmp As New Bitmap(width, height, Imaging.PixelFormat.Format32bppArgb)
        Dim i As Integer
        Dim v As Integer

        If format <= 2 Then
            DecodeBlocks(data, width, height, format, pixels)
        Else
            For i = 0 To pixels.Length - 1
                Select Case format
                    Case 3, 10 ' P8, Y8: grey
                        pixels(i) = Grey(data(i), 255)
                    Case 4 ' A8R8G8B8
                        pixels(i) = BitConverter.ToInt32(data, i * 4)
                    Case 5 ' X8R8G8B8
                        pixels(i) = BitConverter.ToInt32(data, i * 4) Or &HFF000000
                    Case 6 ' R5G6B5
                        v = BitConverter.ToUInt16(data, i * 2)
                        pixels(i) = Argb(255, Expand(v >> 11, 31), Expand((v >> 5) And 63, 63), Expand(v And 31, 31))
                    Case 7 ' A1R5G5B5
                        v = BitConverter.ToUInt16(data, i * 2)
                        pixels(i) = Argb((v >> 15) * 255, Expand((v >> 10) And 31, 31), Expand((v >> 5) And 31, 31), Expand(v And 31, 31))
                    Case 8 ' A4R4G4B4
                        v = BitConverter.ToUInt16(data, i * 2)
                        pixels(i) = Argb(Expand(v >> 12, 15), Expand((v >> 8) And 15, 15), Expand((v >> 4) And 15, 15), Expand(v And 15, 15))
                    Case 9 ' A8: white with the value as alpha
                        pixels(i) = Argb(data(i), 255, 255, 255)
                    Case 11 ' AY8: the value is both alpha and intensity
                        pixels(i) = Grey(data(i), data(i))
                    Case 12 ' A8Y8: intensity in the low byte, alpha in the high byte
                        pixels(i) = Grey(data(i * 2), data(i * 2 + 1))
                End Select
            Next
        End If

        Dim lock As Imaging.BitmapData = bmp.LockBits(New Rectangle(0, 0, width, height), Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format32bppArgb)
        For i = 0 To height - 1
            Runtime.InteropServices.Marshal.Copy(pixels, i * width, New IntPtr(lock.Scan0.ToInt64() + CLng(i) * lock.Stride), width)
        Next
        bmp.UnlockBits(lock)
        Return bmp
    End Function

    ''' <summary>
    ''' DXT1 blocks are 8 bytes of colour; DXT2/3 put 8 bytes of 4-bit alpha before them and DXT4/5
    ''' two alpha end points and 16 3-bit indexes.
    ''' </summary>
    Private Shared Sub DecodeBlocks(ByVal data() As Byte, ByVal width As Integer, ByVal height As Integer, ByVal format As Integer, ByVal pixels() As Integer)
        Dim blockSize As Integer = CInt(IIf(format = 0, 8, 16))
        Dim pos As Integer = 0
        Dim bx, by, p, x, y As Integer
        Dim alpha(15) As Integer
        Dim colors(3) As Integer
        Dim ramp(7) As Integer
        Dim bits As Long
        Dim c0, c1 As Integer
        Dim indexes As UInteger

        For by = 0 To (height + 3) \ 4 - 1
            For bx = 0 To (width + 3) \ 4 - 1
                For p = 0 To 15
                    alpha(p) = 255
                Next
                If format = 1 Then
                    For p = 0 To 15
                        alpha(p) = ((data(pos + p \ 2) >> (4 * (p And 1))) And 15) * 17
                    Next
                ElseIf format = 2 Then
                    ramp(0) = data(pos) : ramp(1) = data(pos + 1)
                    For p = 2 To 7
                        If ramp(0) > ramp(1) Then
                            ramp(p) = ((8 - p) * ramp(0) + (p - 1) * ramp(1)) \ 7
                        ElseIf p < 6 Then
                            ramp(p) = ((6 - p) * ramp(0) + (p - 1) * ramp(1)) \ 5
                        Else
                            ramp(p) = (p - 6) * 255
                        End If
                    Next
                    bits = 0
                    For p = 0 To 5
                        bits = bits Or (CLng(data(pos + 2 + p)) << (8 * p))
                    Next
                    For p = 0 To 15
                        alpha(p) = ramp(CInt((bits >> (3 * p)) And 7))
                    Next
                End If

                c0 = BitConverter.ToUInt16(data, pos + blockSize - 8)
                c1 = BitConverter.ToUInt16(data, pos + blockSize - 6)
                indexes = BitConverter.ToUInt32(data, pos + blockSize - 4)
                colors(0) = Rgb565(c0) : colors(1) = Rgb565(c1)
                If c0 > c1 OrElse format <> 0 Then
                    colors(2) = Mix(colors(0), colors(1), 2, 1, 3)
                    colors(3) = Mix(colors(0), colors(1), 1, 2, 3)
                Else
                    colors(2) = Mix(colors(0), colors(1), 1, 1, 2)
                    colors(3) = -1                    ' transparent black
                End If

                For p = 0 To 15
                    x = bx * 4 + (p And 3) : y = by * 4 + p \ 4
                    If x < width AndAlso y < height Then
                        If colors(CInt((indexes >> (2 * p)) And 3UI)) = -1 Then
                            pixels(y * width + x) = 0
                        Else
                            pixels(y * width + x) = (alpha(p) << 24) Or colors(CInt((indexes >> (2 * p)) And 3UI))
                        End If
                    End If
                Next
                pos += blockSize
            Next
        Next
    End Sub

    Private Shared Function Rgb565(ByVal v As Integer) As Integer
        Return (Expand(v >> 11, 31) << 16) Or (Expand((v >> 5) And 63, 63) << 8) Or Expand(v And 31, 31)
    End Function

    ' Weighs each 8-bit channel of two RGB colours: (a * wa + b * wb) / total.
    Private Shared Function Mix(ByVal a As Integer, ByVal b As Integer, ByVal wa As Integer, ByVal wb As Integer, ByVal total As Integer) As Integer
        Dim result As Integer = 0
        Dim shift As Integer
        For shift = 0 To 16 Step 8
            result = result Or ((((a >> shift) And 255) * wa + ((b >> shift) And 255) * wb) \ total) << shift
        Next
        Return result
    End Function

    Private Shared Function Expand(ByVal v As Integer, ByVal max As Integer) As Integer
        Return v * 255 \ max
    End Function

    Private Shared Function Argb(ByVal a As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer) As Integer
        Return (a << 24) Or (r << 16) Or (g << 8) Or b
    End Function

    Private Shared Function Grey(ByVal v As Integer, ByVal a As Integer) As Integer
        Return Argb(a, v, v, v)
    End Function
End Class
