
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>HaloMapStruct.Load and LoadMapArrays on the generated maps, and Load's rejections.</summary>
Public Class LoadTests
    ''' <summary>
    ''' Version 8 uses the Halo 2 generator; versions 7 and 5 use the Halo 1 generator with that
    ''' version number.
    ''' </summary>
    <Theory>
    <InlineData(8)>
    <InlineData(7)>
    <InlineData(5)>
    Sub LoadsTagsOfEachFormat(ByVal Version As Short)
        Dim Map As New HaloMapStruct
        Map.MapFile = If(Version = 8, TestMaps.WriteHalo2(), TestMaps.WriteHalo1(Version))
        Map.Load()
        Map.LoadMapArrays()
        Assert.Equal(If(Version = 8, HaloMapStruct.HaloFormat.Halo2, HaloMapStruct.HaloFormat.Halo1), Map.Format)
        Assert.Equal(If(Version = 8, TestMaps.Magic2, TestMaps.Magic1), Map.MapMagic)
        Assert.Equal("testmap", Map.MapName)
        Assert.Equal(3, Map.TagCount)
        Assert.Equal({"scnr", "bitm", "snd!"}, Map.Tags.Take(3).Select(Function(T) T.TagType))
        Assert.Equal({"scenarios\test\test", "textures\test\bitmap", "sound\test\beep"}, Map.Tags.Take(3).Select(Function(T) T.Filename))
        ' Tree nodes follow index order and read "[type] Name".
        Assert.Equal({"[scnr] Scenario", "[bitm] Bitmap Texture", "[snd!] Sound"}, Map.Tree.Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
        ' The index is 3 entries of 16 bytes for Halo 2 and 32 bytes for Halo 1, so 48 or 96
        ' bytes.
        Assert.Equal(3 * If(Version = 8, 16, 32), Map.Index.Length)
        ' The bitm metadata holds a pointer to its own +0x80: it lands there only if MetaOffset,
        ' MetaSize and MapMagic are right.
        Dim Bitm As TagInfoStruct = Map.Tags(1)
        Assert.Equal(Bitm.MetaSize, Bitm.Metadata.Length)
        ' The word at metadata byte 72 minus MapMagic must equal MetaOffset + 0x80, its own file
        ' position.
        Assert.Equal(Bitm.MetaOffset + &H80, BitConverter.ToInt32(Bitm.Metadata, 72) - Map.MapMagic)
        Assert.Equal(AscW("b"), CInt(Bitm.Metadata(&H80)))
        If Version = 8 Then Assert.Equal({Nothing, "default", "beep_string"}, Map.Scripts.Take(3))
    End Sub

    <Fact>
    Sub TakesTheSbspFromTheScenarioBspTable()
        Dim Map As New HaloMapStruct
        Map.MapFile = TestMaps.WriteHalo2(WithBsp:=True)
        Map.Load()
        Map.LoadMapArrays()
        ' With a BSP, the sbsp takes index 1 and bitm and snd! move down one place.
        Assert.Equal({"scnr", "sbsp", "bitm", "snd!"}, Map.Tags.Select(Function(T) T.TagType))
        Assert.Equal(1, Map.BspCount)
        ' The BSP table entry must name tag index 1, and that tag's metadata is read from BspAt.
        Assert.Equal(1, Map.Bsp(0).Tag)
        Assert.Equal(TestMaps.BspAt, Map.Tags(1).MetaOffset)
        Assert.Equal(&H100, Map.Tags(1).Metadata.Length)
    End Sub

    ''' <summary>Halo 1 with snd! made a final sbsp ("psbs" reversed): the bitm before it measures to EndOfFile.</summary>
    <Fact>
    Sub MeasuresTheTagBeforeAFinalSbspToTheEnd()
        Dim Map As New HaloMapStruct
        ' The Halo 1 index starts at 0xA28 with 32-byte entries, so + 32 * 2 is the first word of
        ' the third entry.
        Map.MapFile = TestMaps.WriteBytes(TestMaps.Patch(TestMaps.Halo1(), &HA28 + 32 * 2, &H73627370))
        Map.Load()
        Map.LoadMapArrays()
        Assert.Equal({"scnr", "bitm", "sbsp"}, Map.Tags.Take(3).Select(Function(T) T.TagType))
        ' The expected length is 0x1400 - 0x1200, which is 0x200 bytes.
        Assert.Equal(&H1400 - &H1200, Map.Tags(1).Metadata.Length)
    End Sub

    ''' <summary>Expected is the message Load shows, or the exception Load or LoadMapArrays throws.</summary>
    <Theory>
    <InlineData("empty", "File is empty.", True)>
    <InlineData("bad magic", "Invalid map.", True)>
    <InlineData("h1 tag count", "Invalid map.", True)>
    <InlineData("h2 tag count", "Invalid map.", True)>
    <InlineData("unknown version", "Map enumerator not of type Halo 1 or Halo 2.", False)>
    <InlineData("h1 compressed", "Map is compressed.", False)>
    <InlineData("three bytes", "EndOfStreamException", False)>
    <InlineData("h2 cut before index", "EndOfStreamException", False)>
    <InlineData("h2 no scenario", "IndexOutOfRangeException", False)>
    <InlineData("h1 bsp pointer 0", "IOException", False)>
    <InlineData("h2 meta past end", "InvalidDataException", False)>
    Sub RejectsBrokenMaps(ByVal Kind As String, ByVal Expected As String, ByVal ClearsMapFile As Boolean)
        ' Every case except "empty", "three bytes" and the cut file patches a single word of an
        ' otherwise valid generated map.
        Dim H2() As Byte = TestMaps.Halo2(), H1() As Byte = TestMaps.Halo1()
        Dim Bytes() As Byte
        Select Case Kind
            Case "empty" : Bytes = {}
            Case "bad magic" : Bytes = TestMaps.Patch(H2, 0, &H44414548)
            Case "h1 tag count" : Bytes = TestMaps.Patch(H1, &HA00 + 12, 1000)
            Case "h2 tag count" : Bytes = TestMaps.Patch(H2, &HA00 + 24, 1000)
            Case "unknown version" : Bytes = TestMaps.Patch(H2, 4, 6)
            ' The word at offset 8 is set to one more than the file's length.
            Case "h1 compressed" : Bytes = TestMaps.Patch(H1, 8, H1.Length + 1)
            Case "three bytes" : Bytes = H2.Take(3).ToArray
            Case "h2 cut before index" : Bytes = H2.Take(&H800).ToArray
            Case "h2 no scenario" : Bytes = TestMaps.Patch(H2, &HA00 + 12, 12345)
            Case "h1 bsp pointer 0" : Bytes = TestMaps.Patch(H1, &HC00 + 1448, 0)
            ' The else case is "h2 meta past end": the bitm MetaSize becomes 0x10000, which runs
            ' past the file's end.
            Case Else : Bytes = TestMaps.Patch(H2, &HA44 + 16 + 12, &H10000)  ' bitm MetaSize
        End Select
        Dim Map As New HaloMapStruct
        Map.MapFile = TestMaps.WriteBytes(Bytes)
        ' If neither a message nor an exception appears, "accepted" is left here and fails against
        ' every expected value.
        Dim Thrown As String = "accepted"
        Dim Shown As String = Ui.DismissMessages(Sub()
                                                     Try
                                                         Map.Load()
                                                         ' LoadMapArrays is skipped when Load cleared MapFile
                                                         ' or produced no tags. A rejected map therefore
                                                         ' reports once, by its message.
                                                         If Map.MapFile <> "" AndAlso Map.Tags IsNot Nothing Then Map.LoadMapArrays()
                                                     Catch Ex As Exception
                                                         Thrown = Ex.GetType.Name
                                                     End Try
                                                 End Sub)
        ' The message text wins; the exception's type name is used only when no message box was
        ' shown.
        Assert.Equal(Expected, If(Shown, Thrown))
        If ClearsMapFile Then Assert.Equal("", Map.MapFile)
    End Sub
End Class
