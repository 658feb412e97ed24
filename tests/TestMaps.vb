''' <summary>
''' Writes small maps in the two formats HaloMapStruct.Load reads (Halo 2 version 8, Halo 1 versions 5/7/609).
''' Halo 2 tags, in index order: scnr, [sbsp], bitm, [mode], snd! (last, because the sound reader takes its
''' tables from the last tag). Halo 1 tags: scnr, bitm, snd!. Every Write… call makes a new file in Folder
''' and returns its path; Halo2/Halo1 give the bytes, for tests that break them first (Patch).
''' </summary>
Public Module TestMaps
    Public Const Magic2 As Integer = &H10000000, Magic1 As Integer = &H40440000, BspMagic As Integer = &H20000000
    ''' <summary>Halo 2 file offsets: scnr metadata, bitmap raw, sound raw, and the BSP block (WithBsp).</summary>
    Public Const ScnrAt As Integer = &H1000, RawBitmAt As Integer = &H1400, RawSoundAt As Integer = &H1500, BspAt As Integer = &H1600
    ''' <summary>Halo 2 without WithBsp: the bitm metadata and its 116-byte bitmap entry (chunk offsets at +28, sizes at +52).</summary>
    Public Const BitmAt As Integer = &H1240, BitmEntryAt As Integer = BitmAt + &H80
    ''' <summary>Values in the Halo 2 scnr metadata: a float at +0x10, an integer at +0x14, a string
    ''' reference to Scripts(1) at +0x20 and a tag reference (class, ID) to the bitm at +0x40.</summary>
    Public Const ScnrFloat As Single = 2.5F, ScnrInteger As Integer = 1234
    Public ReadOnly Scripts() As String = {"", "default", "beep_string"}
    ''' <summary>The length of the model section's raw data written by WriteHalo2(ModelRaw:=True).</summary>
    Public Const ModelRawLength As Integer = &H40
    ''' <summary>The collision vertices (X, Y, Z) of the sbsp written by WriteHalo2(WithBsp:=True).</summary>
    Public ReadOnly Vertices()() As Single = {New Single() {1, 2, 3}, New Single() {-4.5F, 5.25F, 6}, New Single() {7, -8, 0.5F}}
    ''' <summary>A new temp folder per test run, deleted when the test domain unloads.</summary>
    Public ReadOnly Folder As String = NewFolder()

    Private Function NewFolder() As String
        Dim Made As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "maptests-" & Guid.NewGuid.ToString("N"))).FullName
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Directory.Delete(Made, True)
        Return Made
    End Function

    Public Function WriteHalo2(Optional ByVal WithBsp As Boolean = False, Optional ByVal WithModel As Boolean = False, Optional ByVal ModelRaw As Boolean = False, Optional ByVal TwoSoundChunks As Boolean = False) As String
        Return WriteBytes(Halo2(WithBsp, WithModel, ModelRaw, TwoSoundChunks))
    End Function

    Public Function WriteHalo1(Optional ByVal Version As Short = 7) As String
        Return WriteBytes(Halo1(Version))
    End Function

    Public Function WriteBytes(ByVal Bytes() As Byte) As String
        Dim MapPath As String = Path.Combine(Folder, Guid.NewGuid.ToString("N") & ".map")
        File.WriteAllBytes(MapPath, Bytes)
        Return MapPath
    End Function

    ''' <summary>A copy of Bytes with the Int32 at Offset replaced by Value.</summary>
    Public Function Patch(ByVal Bytes() As Byte, ByVal Offset As Integer, ByVal Value As Integer) As Byte()
        Dim Copy() As Byte = CType(Bytes.Clone, Byte())
        BitConverter.GetBytes(Value).CopyTo(Copy, Offset)
        Return Copy
    End Function

    ''' <summary>A script string longer than 15 characters, which WithLongScript puts in.</summary>
    Public Const LongScript As String = "a_long_script_string"

    ''' <summary>A copy of Halo 2 Bytes whose Scripts(2) is LongScript, referred to (length 20, index 2) at scnr +0x30.</summary>
    Public Function WithLongScript(ByVal Bytes() As Byte) As Byte()
        Dim Copy() As Byte = Patch(Bytes, ScnrAt + &H30, (LongScript.Length << 24) Or 2)
        Ascii(LongScript & vbNullChar).CopyTo(Copy, &H800 + Scripts(1).Length + 2)
        Return Copy
    End Function

    ''' <summary>Tag IDs: both 16-bit halves rise by one per tag (tag 0 is 0xE1740000).</summary>
    Public Function TagId(ByVal Index As Integer) As Integer
        Return ((&HE174 + Index) << 16) Or Index
    End Function

    ''' <param name="ModelRaw">With WithModel: the mode metadata moves to the old end of the file and holds one
    ''' 92-byte section entry (at +0x30, pointer at +40) whose ModelRawLength raw bytes lie at +0x100.</param>
    ''' <param name="TwoSoundChunks">The sound's 256 raw bytes become two 128-byte chunks (table in the scnr's tail).</param>
    Public Function Halo2(Optional ByVal WithBsp As Boolean = False, Optional ByVal WithModel As Boolean = False, Optional ByVal ModelRaw As Boolean = False, Optional ByVal TwoSoundChunks As Boolean = False) As Byte()
        Dim Tags As New List(Of String()) From {New String() {"scnr", "scenarios\test\test"}}
        If WithBsp Then Tags.Add(New String() {"sbsp", "scenarios\test\test_bsp"})
        Tags.Add(New String() {"bitm", "textures\test\bitmap"})
        If WithModel Then Tags.Add(New String() {"mode", "objects\test\model"})
        Tags.Add(New String() {"snd!", "sound\test\beep"})
        Const Index As Integer = &HA00, Names As Integer = &H900
        Dim W As New BinaryWriter(New MemoryStream)
        At(W, 0).Write(Ascii("daeh")) : W.Write(CShort(8))
        Dim EndOfFile As Integer = If(WithBsp, BspAt + &H100, BspAt)
        At(W, 8).Write(EndOfFile)
        At(W, &H10).Write(Index) : W.Write(ScnrAt - Index) : W.Write(RawBitmAt - ScnrAt) : W.Write(RawBitmAt - Index)  ' A, B, C = A + B
        At(W, &H140).Write(CByte(1))
        At(W, &H164).Write(Scripts.Length) : At(W, &H170).Write(&H800)  ' script strings at 0x800
        At(W, &H198).Write(Ascii("testmap" & vbNullChar))
        At(W, &H800).Write(Ascii(String.Join(vbNullChar, Scripts) & vbNullChar))
        Dim NameTable As String = String.Join(vbNullChar, Tags.Select(Function(T) T(1))) & vbNullChar
        At(W, Names).Write(Ascii(NameTable))                           ' the index's first byte follows it
        At(W, &H2C4).Write(Names) : W.Write(0) : W.Write(Names + NameTable.Length)
        ' Index header; with C = A + B, MapMagic = word0 - index - 32.
        Dim TagsStart As Integer = Index + 32 + 12 * Tags.Count
        At(W, Index).Write(Magic2 + Index + 32) : W.Write(Tags.Count) : W.Write(Magic2 + TagsStart)
        W.Write(TagId(0)) : W.Write(TagId(0)) : W.Write(0) : W.Write(Tags.Count) : W.Write(Ascii("sgat"))
        Dim MetaAt As New Dictionary(Of String, Integer), Offset As Integer = ScnrAt
        For i As Integer = 0 To Tags.Count - 1
            Dim Cls As String = Tags(i)(0), Size As Integer
            Select Case Cls
                Case "scnr" : Size = &H240
                Case "bitm" : Size = &H100
                Case "mode" : Size = &H40
                Case "snd!" : Size = &H80
                Case Else : Size = 0
            End Select
            At(W, Index + 32 + 12 * i).Write(Ascii(StrReverse(Cls))) : W.Write(-1) : W.Write(-1)
            At(W, TagsStart + 16 * i).Write(Ascii(StrReverse(Cls))) : W.Write(TagId(i))
            ' The sbsp entry stays 0/0: the scenario's BSP table gives its offset and size.
            If Cls = "sbsp" Then W.Write(0) : W.Write(0) Else W.Write(Magic2 + Offset) : W.Write(Size)
            MetaAt(Cls) = Offset
            Offset += Size
        Next
        At(W, ScnrAt + &H10).Write(ScnrFloat) : W.Write(ScnrInteger)
        At(W, ScnrAt + &H20).Write((Scripts(1).Length << 24) Or 1)
        At(W, ScnrAt + &H40).Write(Ascii("mtib")) : W.Write(TagId(Tags.FindIndex(Function(T) T(0) = "bitm")))
        If WithBsp Then
            At(W, ScnrAt + 528).Write(1) : W.Write(Magic2 + ScnrAt + &H100)    ' one 68-byte BSP entry
            At(W, ScnrAt + &H100).Write(BspAt) : W.Write(&H100) : W.Write(BspMagic)
            At(W, ScnrAt + &H100 + 20).Write(TagId(1)) : W.Write(0) : W.Write(-1)  ' sbsp ID, no lightmap
            ' Pointers in the block minus BspMagic are relative to the block: collision entry at +0x40,
            ' its vertices (16 bytes apart) at +0xC0; no raw chunks (+0xAC).
            At(W, BspAt + 36).Write(1) : W.Write(BspMagic + &H40)
            At(W, BspAt + &H40 + 56).Write(Vertices.Length) : W.Write(BspMagic + &HC0)
            At(W, BspAt + &HAC).Write(0) : W.Write(BspMagic)
            For v As Integer = 0 To Vertices.Length - 1
                At(W, BspAt + &HC0 + 16 * v).Write(Vertices(v)(0)) : W.Write(Vertices(v)(1)) : W.Write(Vertices(v)(2))
            Next
        End If
        If WithModel Then At(W, MetaAt("mode") + 36).Write(0) : W.Write(Magic2 + MetaAt("mode"))  ' no model sections
        BitmapAndSound(W, Magic2, MetaAt("bitm"), MetaAt("snd!"), RawBitmAt, RawSoundAt)
        If TwoSoundChunks Then
            At(W, MetaAt("snd!") + &H60 + 14).Write(CShort(2)) : At(W, MetaAt("snd!") + 68).Write(Magic2 + ScnrAt + &H220)
            At(W, ScnrAt + &H220).Write(RawSoundAt) : W.Write(CShort(&H80))      ' 12-byte entries: offset, length
            At(W, ScnrAt + &H22C).Write(RawSoundAt + &H80) : W.Write(CShort(&H80))
        End If
        If ModelRaw Then
            Dim ModeAt As Integer = EndOfFile
            At(W, TagsStart + 16 * Tags.FindIndex(Function(T) T(0) = "mode") + 8).Write(Magic2 + ModeAt) : W.Write(&H90)
            At(W, ModeAt + 36).Write(1) : W.Write(Magic2 + ModeAt + &H30)
            At(W, ModeAt + &H30 + 56).Write(ModeAt + &H100) : W.Write(ModelRawLength)
            For i As Integer = 0 To ModelRawLength - 1
                At(W, ModeAt + &H100 + i).Write(CByte((i * 5 + 3) And &HFF))
            Next
            EndOfFile = ModeAt + &H200 : At(W, 8).Write(EndOfFile)
        End If
        W.BaseStream.SetLength(EndOfFile)
        Return CType(W.BaseStream, MemoryStream).ToArray
    End Function

    ''' <summary>Version 5 has a 36-byte index header, 7 and 609 a 40-byte one. Tag 0 is the scenario;
    ''' metadata in index order (scnr 0xC00, bitm 0x1200, snd! 0x1300 to the end, 0x1400).</summary>
    Public Function Halo1(Optional ByVal Version As Short = 7) As Byte()
        Dim Tags()() As String = {New String() {"scnr", "scenarios\test\test"}, New String() {"bitm", "textures\test\bitmap"}, New String() {"snd!", "sound\test\beep"}}
        Dim MetaAt() As Integer = {&HC00, &H1200, &H1300}
        Const Index As Integer = &HA00
        Dim Entries As Integer = Index + If(Version = 5, 36, 40), Names As Integer = Entries + 32 * Tags.Length
        Dim W As New BinaryWriter(New MemoryStream)
        At(W, 0).Write(Ascii("daeh")) : W.Write(Version)
        At(W, 8).Write(&H1400) : At(W, &H10).Write(Index)
        At(W, &H20).Write(Ascii("testmap" & vbNullChar))
        At(W, &H60).Write(CByte(1))                                    ' Multiplayer
        At(W, Index).Write(Magic1 + Entries) : At(W, Index + 12).Write(Tags.Length)  ' MapMagic = word0 - Entries
        For i As Integer = 0 To Tags.Length - 1
            At(W, Entries + 32 * i).Write(Ascii(StrReverse(Tags(i)(0)))) : W.Write(Ascii(StrReverse(Tags(i)(0)))) : W.Write(-1)
            W.Write(TagId(i)) : W.Write(Magic1 + Names) : W.Write(Magic1 + MetaAt(i))
            At(W, Names).Write(Ascii(Tags(i)(1) & vbNullChar))
            Names += Tags(i)(1).Length + 1
        Next
        At(W, MetaAt(0) + 1444).Write(0) : W.Write(Magic1)             ' no BSPs; pointer - MapMagic must be >= 0
        BitmapAndSound(W, Magic1, MetaAt(1), MetaAt(2), &H800, &H900)
        W.BaseStream.SetLength(&H1400)
        Return CType(W.BaseStream, MemoryStream).ToArray
    End Function

    ''' <summary>
    ''' bitm metadata: count 1 / pointer at +68 to a 116-byte entry ("bitm", ten Int16 sizes, chunk offsets
    ''' at +28 ended by -1, sizes at +52) holding one 256-byte chunk. snd! metadata: mono ADPCM, index 0 into
    ''' three tables (+32, +40, +64) that lead to one 256-byte chunk. Both raw chunks follow fixed patterns.
    ''' </summary>
    Private Sub BitmapAndSound(ByVal W As BinaryWriter, ByVal Magic As Integer, ByVal Bitm As Integer, ByVal Sound As Integer, ByVal RawBitm As Integer, ByVal RawSound As Integer)
        At(W, Bitm + 68).Write(1) : W.Write(Magic + Bitm + &H80)
        At(W, Bitm + &H80).Write(Ascii("bitm"))
        For Each Value As Short In New Short() {16, 16, 1, 0, 16, 16, 1, 0, 1, 0}
            W.Write(Value)
        Next
        At(W, Bitm + &H80 + 28).Write(RawBitm)
        For k As Integer = 1 To 5
            W.Write(-1)
        Next
        W.Write(&H100)
        At(W, Sound + 32).Write(1) : W.Write(Magic + Sound + &H50)
        At(W, Sound + 40).Write(1) : W.Write(Magic + Sound + &H60)
        At(W, Sound + 64).Write(1) : W.Write(Magic + Sound + &H70)
        At(W, Sound + &H50 + 8).Write(CShort(0)) : W.Write(CShort(1))   ' Start, Length
        At(W, Sound + &H60 + 12).Write(CShort(0)) : W.Write(CShort(1))  ' Min, Max
        At(W, Sound + &H70).Write(RawSound) : W.Write(CShort(&H100))
        For i As Integer = 0 To &HFF
            At(W, RawBitm + i).Write(CByte((i * 7) And &HFF))
            At(W, RawSound + i).Write(CByte((i * 13 + 1) And &HFF))
        Next
    End Sub

    Private Function At(ByVal W As BinaryWriter, ByVal Offset As Integer) As BinaryWriter
        W.Seek(Offset, SeekOrigin.Begin)
        Return W
    End Function

    Private Function Ascii(ByVal Text As String) As Byte()
        Return Text.Select(Function(C) CByte(AscW(C))).ToArray
    End Function
End Module
