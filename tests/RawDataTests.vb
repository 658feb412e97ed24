''' <summary>
''' The Raw Data Editor's sound, BSP and model jobs, run through MainForm on a generated Halo 2 map with an
''' sbsp, a mode tag with one raw section and a two-chunk sound (128 bytes each at RawSoundAt).
''' </summary>
Public Class RawDataTests
    ' Tag indices: scnr 0, sbsp 1, bitm 2, mode 3, snd! 4 (last). The scenario's BSP table holds one entry.
    Private Const Sbsp As Integer = 1, Model As Integer = 3, Sound As Integer = 4
    ''' <summary>
    ''' File offset of the scenario's single BSP entry, which TestMaps points to from scnr +528:
    ''' three Int32s, the block's offset (BspAt), its size (0x100) and BspMagic, at +0, +4 and +8.
    ''' </summary>
    Private Const BspTable As Integer = TestMaps.ScnrAt + &H100
    ''' <summary>What the three maps beside External's map hold: a byte of their own each.</summary>
    Private Shared ReadOnly Fills As New Dictionary(Of String, Byte) From {{"shared.map", &H11}, {"single_player_shared.map", &H22}, {"mainmenu.map", &H33}}

    ''' <summary>Opens the map (a new one by default), shows the Raw Data Editor pane and selects the tag, as a user does.</summary>
    Private Shared Function Opened(ByVal TagIndex As Integer, Optional ByVal MapPath As String = Nothing) As MapEditor.MainForm
        ' Without MapPath every generator option is on, so one map serves the sound, BSP and model
        ' tests; tests that patch bytes or need sibling maps pass their own path, which
        ' Program.Start opens through File > Open.
        Dim Form As MapEditor.MainForm = Program.Start(If(MapPath, TestMaps.WriteHalo2(WithBsp:=True, WithModel:=True, ModelRaw:=True, TwoSoundChunks:=True)))
        ' Single fails the test unless exactly one button among the controls Ui.AllControls gives
        ' for navRight carries that text, so a renamed or duplicated pane button shows up here
        ' rather than as a wrong pane.
        Ui.AllControls(Program.Item(Of Control)(Form, "navRight")).OfType(Of Button).Single(Function(B) B.Text = "Raw Data Editor").PerformClick()
        SelectTag(Form, TagIndex)
        Return Form
    End Function

    Private Shared Sub SelectTag(ByVal Form As MapEditor.MainForm, ByVal TagIndex As Integer)
        Dim Tree As TreeView = Program.Item(Of TreeView)(Form, "trwTagViewer")
        ' Tag nodes are matched anywhere in the tree by a numeric Tag equal to the tag index;
        ' nodes whose Tag is not numeric never match, and Single throws when no node or more than
        ' one carries the index.
        Tree.SelectedNode = Nodes(Tree.Nodes).Single(Function(N) IsNumeric(N.Tag) AndAlso CInt(N.Tag) = TagIndex)
        ' DoEvents processes the pending messages before the caller reads the editor's boxes.
        Application.DoEvents()
    End Sub

    Private Shared Function Nodes(ByVal Collection As TreeNodeCollection) As IEnumerable(Of TreeNode)
        ' Flattens the tree depth-first, each node before its own children: for a root A with a
        ' child B, the order is A, B, then A's next sibling.
        Return Collection.Cast(Of TreeNode).SelectMany(Function(N) {N}.Concat(Nodes(N.Nodes)))
    End Function

    ''' <summary>Clicks the button and answers its dialogs; returns the message box texts.</summary>
    Private Shared Function Click(ByVal Form As MapEditor.MainForm, ByVal Button As String, ByVal ParamArray Answers() As Object) As String
        ' The button is clicked inside Program.Answer, so each modal window it opens takes the
        ' next of Answers in order; the result is the message box texts joined by "|", or Nothing
        ' when none showed.
        Return Program.Answer(Sub() Program.Item(Of Button)(Form, Button).PerformClick(), Answers)
    End Function

    Private Shared Function MapBytes(ByVal Form As MapEditor.MainForm, ByVal Offset As Integer, ByVal Count As Integer) As Byte()
        ' The file is read from disk on each call, so it shows what the form has written so far;
        ' an Offset near or past the end yields a shorter or empty array.
        Return File.ReadAllBytes(Form.Map.MapFile).Skip(Offset).Take(Count).ToArray
    End Function

    Private Shared Function NewFile(ByVal Name As String, Optional ByVal Bytes() As Byte = Nothing) As String
        ' Each call gets its own GUID folder, so two files of the same name, such as two beep.wav
        ' targets in one test, never collide; without Bytes only the folder exists, giving a save
        ' dialog a path to create.
        Dim Made As String = Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"), Name)
        Directory.CreateDirectory(Path.GetDirectoryName(Made))
        If Bytes IsNot Nothing Then File.WriteAllBytes(Made, Bytes)
        Return Made
    End Function

    ''' <summary>The map of Opened with type byte MapType and both sound chunks' offsets flagged Flag (&amp;H80000000 a
    ''' shared map, &amp;H40000000 mainmenu.map), in a folder of its own beside the three maps of Fills.</summary>
    Private Shared Function External(ByVal Flag As Integer, ByVal MapType As Byte) As String
        Dim Bytes() As Byte = TestMaps.Halo2(WithBsp:=True, WithModel:=True, ModelRaw:=True, TwoSoundChunks:=True)
        ' Both chunk-table entries in the scnr tail get Flag in their offset: with the shared
        ' flag, 0x1500 becomes 0x80001500 and 0x1580 becomes 0x80001580, so the chunks are read
        ' from a sibling map, not this one.
        Bytes = TestMaps.Patch(TestMaps.Patch(Bytes, TestMaps.ScnrAt + &H220, TestMaps.RawSoundAt Or Flag), TestMaps.ScnrAt + &H22C, (TestMaps.RawSoundAt + &H80) Or Flag)
        ' Header byte 0x140, which Halo2 sets to 1, is the map type the shared-sound theory
        ' varies: 0 picks single_player_shared.map, 1 picks shared.map.
        Bytes(&H140) = MapType
        Dim MapPath As String = NewFile("test.map", Bytes)
        For Each Fill As KeyValuePair(Of String, Byte) In Fills
            ' Each sibling is as long as the test map and holds only its own byte, so bytes read
            ' at RawSoundAt name the map they came from: 256 bytes of 0x22 mean
            ' single_player_shared.map.
            File.WriteAllBytes(Path.Combine(Path.GetDirectoryName(MapPath), Fill.Key), Enumerable.Repeat(Fill.Value, Bytes.Length).ToArray)
        Next
        Return MapPath
    End Function

    Private Shared Sub SelectChunk(ByVal Form As MapEditor.MainForm, ByVal Index As Integer)
        Dim Chunks As TreeView = Program.Item(Of TreeView)(Form, "trwSoundChunks")
        ' Index counts the chunk nodes at the tree's top level: 0 is the chunk at RawSoundAt, 1
        ' the one at RawSoundAt + 0x80.
        Chunks.SelectedNode = Chunks.Nodes(Index)
        Application.DoEvents()
    End Sub

    <Fact>
    Sub SaveSoundWritesEveryChunkWithOrWithoutTheAdpcmHeader()
        Using Form As MapEditor.MainForm = Opened(Sound)
            Dim Plain As String = NewFile("beep.wav"), Headed As String = NewFile("beep.wav")
            Program.Item(Of CheckBox)(Form, "chkAttachHeader").Checked = False
            ' With no header the saved file is the sound's raw bytes alone, both 128-byte chunks
            ' back to back, 0x1500 through 0x15FF.
            Click(Form, "btnSaveSound", Plain)
            Program.Item(Of CheckBox)(Form, "chkAttachHeader").Checked = True
            Click(Form, "btnSaveSound", Headed)
            Dim Raw() As Byte = MapBytes(Form, TestMaps.RawSoundAt, &H100), Wave() As Byte = File.ReadAllBytes(Headed)
            Assert.Equal(Raw, File.ReadAllBytes(Plain))
            Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(Wave, 0, 4))
            Assert.Equal(&H69S, BitConverter.ToInt16(Wave, 20))  ' Xbox ADPCM, one channel
            Assert.Equal(1S, BitConverter.ToInt16(Wave, 22))
            ' The header takes 48 bytes, with the format tag at 20 and the channel count at 22;
            ' the raw data follows unchanged from byte 48, the same offset the other tests skip.
            Assert.Equal(Raw, Wave.Skip(48).ToArray)
        End Using
    End Sub

    <Fact>
    Sub InjectSoundWritesTheFileOverEveryChunk()
        Using Form As MapEditor.MainForm = Opened(Sound)
            ' Raw data whose first bytes are no text (0xF4 0xE7 ...): the RIFF test reads them as bytes.
            Dim Source() As Byte = MapBytes(Form, TestMaps.RawSoundAt, &H100).Reverse.ToArray
            Click(Form, "btnInjectSound", NewFile("beep.wav", Source))
            ' The 256-byte file spans both chunks: its first 128 bytes land at 0x1500 and the rest
            ' at 0x1580, since the generator places the chunks back to back.
            Assert.Equal(Source, MapBytes(Form, TestMaps.RawSoundAt, &H100))
        End Using
    End Sub

    <Fact>
    Sub SelectingAChunkShowsItsOffsetAndSize()
        Using Form As MapEditor.MainForm = Opened(Sound)
            SelectChunk(Form, 1)
            ' The offset is shown in hex without a prefix and the size in decimal: chunk 1 gives
            ' "1580" and "128".
            Assert.Equal(Hex(TestMaps.RawSoundAt + &H80), Program.Item(Of TextBox)(Form, "txtSoundOffset").Text)
            Assert.Equal("128", Program.Item(Of TextBox)(Form, "txtSoundSize").Text)
        End Using
    End Sub

    <Fact>
    Sub SaveChunkWritesTheSelectedChunk()
        Using Form As MapEditor.MainForm = Opened(Sound)
            SelectChunk(Form, 1)
            Program.Item(Of CheckBox)(Form, "chkAttachHeader").Checked = False
            Dim Saved As String = NewFile("beep.wav")
            Click(Form, "btnSaveChunk", Saved)
            ' Only chunk 1's 128 bytes from 0x1580 are written, and with chkAttachHeader off no
            ' header precedes them.
            Assert.Equal(MapBytes(Form, TestMaps.RawSoundAt + &H80, &H80), File.ReadAllBytes(Saved))
        End Using
    End Sub

    <Fact>
    Sub InjectChunkWritesOverTheSelectedChunkOnly()
        Using Form As MapEditor.MainForm = Opened(Sound)
            ' Chunk 0 is read before the injection so that the last assert can show the write
            ' stopped at the selected chunk.
            Dim First() As Byte = MapBytes(Form, TestMaps.RawSoundAt, &H80)
            Dim Source() As Byte = MapBytes(Form, TestMaps.RawSoundAt + &H80, &H80).Reverse.ToArray  ' starts 0xF4 0xE7: no text
            SelectChunk(Form, 1)
            Click(Form, "btnInjectChunk", NewFile("chunk.raw", Source))
            Assert.Equal(Source, MapBytes(Form, TestMaps.RawSoundAt + &H80, &H80))
            Assert.Equal(First, MapBytes(Form, TestMaps.RawSoundAt, &H80))
        End Using
    End Sub

    <Fact>
    Sub MediaPlayerGetsTheExportedSoundAndGivesItBack()
        Using Form As MapEditor.MainForm = Opened(Sound)
            Dim Player As AxMediaPlayer.AxMediaPlayer = Program.Item(Of AxMediaPlayer.AxMediaPlayer)(Form, "wmpSound")
            Click(Form, "btnPlaySound")
            ' The first click exports the sound with its 48-byte header to Data\Sound.wav under
            ' the program's folder (the test host folder here), gives that path to the player and
            ' disables the tag tree.
            Assert.Equal(Application.StartupPath & "\Data\Sound.wav", Player.FileName)
            Assert.Equal(MapBytes(Form, TestMaps.RawSoundAt, &H100), File.ReadAllBytes(Player.FileName).Skip(48).ToArray)
            Assert.False(Program.Item(Of TreeView)(Form, "trwTagViewer").Enabled)
            ' A second click clears the player's FileName and enables the tag tree again, so the
            ' button toggles between the two states.
            Click(Form, "btnPlaySound")
            Assert.Equal("", Player.FileName)
            Assert.True(Program.Item(Of TreeView)(Form, "trwTagViewer").Enabled)
        End Using
    End Sub

    ''' <summary>Each box is cleared first, as a user does before typing: an empty box writes nothing.</summary>
    <Fact>
    Sub EditingTheBspBoxesWritesTheBspTable()
        Using Form As MapEditor.MainForm = Opened(Sbsp)
            For Each Box As String In {"txtBspMagic", "txtBspSize", "txtBspOffset"}
                Program.Item(Of TextBox)(Form, Box).Text = ""
            Next
            ' Magic and size are typed in decimal and the offset in hex: "1680" is stored as
            ' 0x1680, "300" as 300, and the magic 0x20001000 as its decimal text.
            Program.Item(Of TextBox)(Form, "txtBspMagic").Text = CStr(TestMaps.BspMagic + &H1000)
            Program.Item(Of TextBox)(Form, "txtBspSize").Text = "300"
            Program.Item(Of TextBox)(Form, "txtBspOffset").Text = "1680"
            Dim Entry() As Byte = MapBytes(Form, BspTable, 12)
            ' The entry's Int32s are offset, size and magic, so the expected order differs from
            ' the order in which the boxes were filled.
            Assert.Equal({&H1680, 300, TestMaps.BspMagic + &H1000}, {0, 4, 8}.Select(Function(At) BitConverter.ToInt32(Entry, At)).ToArray)
        End Using
    End Sub

    <Fact>
    Sub SelectingTheBspShowsItsEntryAndLeavesTheMapAsItWas()
        ' The generator is deterministic, so a fresh copy of its bytes equals the file as written;
        ' any byte the selection wrote would break the second assert.
        Dim Before() As Byte = TestMaps.Halo2(WithBsp:=True, WithModel:=True, ModelRaw:=True, TwoSoundChunks:=True)
        Using Form As MapEditor.MainForm = Opened(Sbsp)
            ' Magic shows in decimal, size 256 in decimal and offset 0x1600 as "1600", matching
            ' the entry TestMaps wrote at BspTable.
            Assert.Equal({CStr(TestMaps.BspMagic), "256", Hex(TestMaps.BspAt)}, {"txtBspMagic", "txtBspSize", "txtBspOffset"}.Select(Function(Box) Program.Item(Of TextBox)(Form, Box).Text).ToArray)
            Assert.Equal(Before, File.ReadAllBytes(Form.Map.MapFile))
        End Using
    End Sub

    <Fact>
    Sub InjectBspWritesTheMetaAndItsSizeIntoTheTable()
        Using Form As MapEditor.MainForm = Opened(Sbsp)
            Dim Meta() As Byte = MapBytes(Form, TestMaps.BspAt, &HC0)
            ' One changed byte makes the injection visible, since the meta otherwise equals the
            ' block already in the map.
            Meta(&H10) = &H5A
            Dim MetaPath As String = NewFile("test_bsp.meta", Meta)
            File.WriteAllLines(MetaPath & ".data", {"Filename|scenarios\test\test_bsp", "TagType|sbsp"})
            Assert.Equal("Complete.", Click(Form, "btnInjectBsp", MetaPath))
            Assert.Equal(Meta.Take(&HBF).ToArray, MapBytes(Form, TestMaps.BspAt, &HBF))
            ' The table's size field at +4 becomes the meta's length, 0xC0, where the generator
            ' wrote 0x100.
            Assert.Equal(&HC0, BitConverter.ToInt32(MapBytes(Form, BspTable + 4, 4), 0))
        End Using
    End Sub

    <Fact>
    Sub SaveModelWritesTheMetaAndTheRawSections()
        Using Form As MapEditor.MainForm = Opened(Model)
            ' With ModelRaw the mode metadata is moved to the old end of the file, so its offset
            ' is taken from the loaded map.
            Dim MetaPath As String = NewFile("model[mode].meta"), ModeAt As Integer = Form.Map.Tags(Model).MetaOffset
            Click(Form, "btnSaveModel", MetaPath)
            ' The meta file holds the 0x90 bytes that the mode's index entry gives as its size.
            Assert.Equal(MapBytes(Form, ModeAt, &H90), File.ReadAllBytes(MetaPath))
            ' The generator puts the section count 1 at +36 and, at +40, a pointer to the one
            ' entry at +0x30 (48); this line records those three numbers.
            Assert.Contains("Reflexive|40|48|1", File.ReadAllLines(MetaPath & ".data"))
            ' Sections go into a folder named after the meta path without its extension, one file
            ' per section: Model[0].raw holds the 0x40 bytes at ModeAt + 0x100.
            Assert.Equal(MapBytes(Form, ModeAt + &H100, TestMaps.ModelRawLength), File.ReadAllBytes(Path.ChangeExtension(MetaPath, Nothing) & "/Model[0].raw"))
        End Using
    End Sub

    <Fact>
    Sub RawModelInjectWritesTheSectionAndItsLength()
        Using Form As MapEditor.MainForm = Opened(Model)
            Dim MetaPath As String = NewFile("model[mode].meta"), ModeAt As Integer = Form.Map.Tags(Model).MetaOffset
            ' Saving first creates the .data file and the section folder from which the injection
            ' takes its input.
            Click(Form, "btnSaveModel", MetaPath)
            ' A 0x20-byte section of 0xC0 through 0xDF, half the original 0x40, so both the new
            ' bytes and the new length are visible.
            Dim Section() As Byte = Enumerable.Range(0, &H20).Select(Function(i) CByte(&HC0 + i)).ToArray
            File.WriteAllBytes(Path.ChangeExtension(MetaPath, Nothing) & "/Model[0].raw", Section)
            Click(Form, "btnInjectRawModel", MetaPath)
            Assert.Equal(Section, MapBytes(Form, ModeAt + &H100, &H20))
            ' The section entry at +0x30 keeps its offset at +56 and its length at +60; the length
            ' drops from 0x40 to 0x20.
            Assert.Equal(&H20, BitConverter.ToInt32(MapBytes(Form, ModeAt + &H30 + 60, 4), 0))
        End Using
    End Sub

    ''' <summary>The section's offset keeps its kind flag (&amp;H80000000 Alternate, &amp;H40000000 Extended), and the
    ''' table is found by a Structure|36 line as by Reflexive|40.</summary>
    <Theory>
    <InlineData(&H80000000, "Reflexive|40")>
    <InlineData(&H40000000, "Reflexive|40")>
    <InlineData(0, "Structure|36")>
    Sub RawModelInjectKeepsTheOffsetsKindAndReadsEitherMarker(ByVal Flag As Integer, ByVal Marker As String)
        Const ModeAt As Integer = TestMaps.BspAt + &H100  ' where ModelRaw puts the mode metadata of a map WithBsp
        ' Example: 0x1800 Or &H80000000 gives 0x80001800; with Flag 0 the offset stays plain
        ' 0x1800.
        Dim Offset As Integer = (ModeAt + &H100) Or Flag
        Dim Bytes() As Byte = TestMaps.Patch(TestMaps.Halo2(WithBsp:=True, WithModel:=True, ModelRaw:=True, TwoSoundChunks:=True), ModeAt + &H30 + 56, Offset)
        Using Form As MapEditor.MainForm = Opened(Model, TestMaps.WriteBytes(Bytes))
            Dim MetaPath As String = NewFile("model[mode].meta")
            Click(Form, "btnSaveModel", MetaPath)
            ' For the Reflexive cases the replace changes nothing; for the Structure case the line
            ' becomes "Structure|36|48|1".
            File.WriteAllText(MetaPath & ".data", File.ReadAllText(MetaPath & ".data").Replace("Reflexive|40|", Marker & "|"))
            ' 32 zero bytes replace the section, so its length becomes 0x20.
            File.WriteAllBytes(Path.ChangeExtension(MetaPath, Nothing) & "/Model[0].raw", New Byte(&H1F) {})
            Click(Form, "btnInjectRawModel", MetaPath)
            ' The offset Int32 must come back with its flag bits exactly as patched, followed by
            ' the new length 0x20.
            Assert.Equal({Offset, &H20}, {0, 4}.Select(Function(At) BitConverter.ToInt32(MapBytes(Form, ModeAt + &H30 + 56 + At, 4), 0)))
        End Using
    End Sub

    <Fact>
    Sub SaveModelThatCannotWriteASectionSaysSo()
        Using Form As MapEditor.MainForm = Opened(Model)
            Dim MetaPath As String = NewFile("model[mode].meta")
            ' A folder stands where the section's file goes, so the file can't be made.
            Directory.CreateDirectory(Path.ChangeExtension(MetaPath, Nothing) & "/Model[0].raw")
            ' The failure arrives as a message box, whose text Click returns.
            Assert.StartsWith("The models could not be saved: ", Click(Form, "btnSaveModel", MetaPath))
        End Using
    End Sub

    <Fact>
    Sub InjectSoundSkipsTheHeaderOfARiffFile()
        Using Form As MapEditor.MainForm = Opened(Sound)
            Dim Data() As Byte = Enumerable.Range(0, &H100).Select(Function(i) CByte(i Xor &H55)).ToArray
            ' A 48-byte header ("RIFF" plus 44 zero bytes) before 256 data bytes; only the data
            ' may reach the map.
            Dim Wave() As Byte = Text.Encoding.ASCII.GetBytes("RIFF").Concat(New Byte(43) {}).Concat(Data).ToArray
            Click(Form, "btnInjectSound", NewFile("beep.wav", Wave))
            Assert.Equal(Data, MapBytes(Form, TestMaps.RawSoundAt, &H100))
        End Using
    End Sub

    <Fact>
    Sub InjectSoundTooLargeAnsweredNoLeavesTheMapAndReleasesIt()
        Using Form As MapEditor.MainForm = Opened(Sound)
            Dim Before() As Byte = File.ReadAllBytes(Form.Map.MapFile)
            ' A 300-byte (0x12C) file against 256 bytes of chunks brings up a size prompt; No is
            ' its answer, and the map must stay as it was.
            Dim Message As String = Click(Form, "btnInjectSound", NewFile("big.wav", New Byte(&H12B) {}), DialogResult.No)
            Assert.StartsWith("The sound you are injecting is bigger", Message)
            ' The map is closed again: selecting another tag reads it.
            SelectTag(Form, Sbsp)
            ' The sbsp entry still reads back as 256, and the map file keeps every byte.
            Assert.Equal("256", Program.Item(Of TextBox)(Form, "txtBspSize").Text)
            Assert.Equal(Before, File.ReadAllBytes(Form.Map.MapFile))
        End Using
    End Sub

    <Fact>
    Sub InjectChunkTooLargeAnsweredYesIsCutToTheChunk()
        Using Form As MapEditor.MainForm = Opened(Sound)
            Dim Second() As Byte = MapBytes(Form, TestMaps.RawSoundAt + &H80, &H80)
            ' 200 bytes (0xC8) meet a 128-byte chunk; the test picks no chunk, and the write is
            ' checked at chunk 0.
            Dim Source() As Byte = Enumerable.Range(0, &HC8).Select(Function(i) CByte(i)).ToArray
            Click(Form, "btnInjectChunk", NewFile("chunk.raw", Source), DialogResult.Yes)
            Assert.Equal(Source.Take(&H80).ToArray, MapBytes(Form, TestMaps.RawSoundAt, &H80))
            ' Answering Yes cuts the data to 128 bytes, so chunk 1, which lies right after chunk
            ' 0, is left untouched.
            Assert.Equal(Second, MapBytes(Form, TestMaps.RawSoundAt + &H80, &H80))
        End Using
    End Sub

    ''' <summary>A shared sound comes from single_player_shared.map on a Campaign map (type byte 0), from shared.map on a Multiplayer one.</summary>
    <Theory>
    <InlineData(0, "single_player_shared.map")>
    <InlineData(1, "shared.map")>
    Sub SaveSoundReadsASharedSoundFromTheSharedMapOfTheMapsType(ByVal MapType As Byte, ByVal Holder As String)
        Using Form As MapEditor.MainForm = Opened(Sound, External(&H80000000, MapType))
            Dim Saved As String = NewFile("beep.wav")
            Click(Form, "btnSaveSound", Saved)
            ' Skipping the 48-byte header leaves 256 bytes that must all be the holder's fill
            ' byte, for example 0x22 for type 0.
            Assert.Equal(Enumerable.Repeat(Fills(Holder), &H100), File.ReadAllBytes(Saved).Skip(48))
        End Using
    End Sub

    <Fact>
    Sub SelectingASoundAgainShowsItsFirstChunk()
        Using Form As MapEditor.MainForm = Opened(Sound)
            SelectChunk(Form, 1)
            SelectChunk(Form, 0)
            SelectTag(Form, Sbsp)
            SelectTag(Form, Sound)
            Assert.Equal({Hex(TestMaps.RawSoundAt), "128"}, {Program.Item(Of TextBox)(Form, "txtSoundOffset").Text, Program.Item(Of TextBox)(Form, "txtSoundSize").Text})
        End Using
    End Sub

    ''' <summary>Inject Sound and Inject Chunk write into the map that holds the chunks and leave this map as it was.</summary>
    <Theory>
    <InlineData("btnInjectSound", &H80000000, 0, "single_player_shared.map")>
    <InlineData("btnInjectChunk", &H40000000, 1, "mainmenu.map")>
    Sub InjectWritesIntoTheMapThatHoldsTheSound(ByVal Button As String, ByVal Flag As Integer, ByVal MapType As Byte, ByVal Holder As String)
        ' Before is read before the form opens, so the last assert shows the test map itself never
        ' changed.
        Dim MapPath As String = External(Flag, MapType), Before() As Byte = File.ReadAllBytes(MapPath)
        Using Form As MapEditor.MainForm = Opened(Sound, MapPath)
            Dim Source() As Byte = Enumerable.Range(0, &H80).Select(Function(i) CByte(&H80 + i)).ToArray
            Click(Form, Button, NewFile("beep.raw", Source))
            ' Both buttons must write the 128 bytes at RawSoundAt in the holder map, which is the
            ' flagged offset with its flag bits removed.
            Assert.Equal(Source, File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(MapPath), Holder)).Skip(TestMaps.RawSoundAt).Take(&H80))
            Assert.Equal(Before, File.ReadAllBytes(MapPath))
        End Using
    End Sub
End Class
