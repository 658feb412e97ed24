''' <summary>The Raw Data Editor's bitmap jobs, run through MainForm on generated Halo 2 maps (bitm raw bytes at
''' 0x1400-0x14FF, the sound's raw bytes right after them).</summary>
Public Class BitmapEditorTests
    ''' <summary>Three internal chunks (offset, size) over the bitm's raw bytes.</summary>
    Private Shared ReadOnly Three() As Integer = {&H1400, &H80, &H1480, &H40, &H14C0, &H40}

    ''' <summary>A map in a folder of its own, with the three shared maps beside it (mainmenu.map all 0x5A), whose
    ''' bitmap entry holds the given (offset, size) chunks in its first slots.</summary>
    Private Shared Function WriteMap(ByVal ParamArray Chunks() As Integer) As String
        Dim Bytes() As Byte = TestMaps.Halo2()
        For k As Integer = 0 To Chunks.Length \ 2 - 1
            Bytes = TestMaps.Patch(TestMaps.Patch(Bytes, TestMaps.BitmEntryAt + 28 + 4 * k, Chunks(2 * k)), TestMaps.BitmEntryAt + 52 + 4 * k, Chunks(2 * k + 1))
        Next
        Dim Folder As String = Directory.CreateDirectory(Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"))).FullName
        File.WriteAllBytes(Path.Combine(Folder, "mainmenu.map"), Enumerable.Repeat(CByte(&H5A), &H200).ToArray)
        File.WriteAllBytes(Path.Combine(Folder, "shared.map"), New Byte(&H1FF) {})
        File.WriteAllBytes(Path.Combine(Folder, "single_player_shared.map"), New Byte(&H1FF) {})
        File.WriteAllBytes(Path.Combine(Folder, "test.map"), Bytes)
        Return Path.Combine(Folder, "test.map")
    End Function

    ''' <summary>Starts MainForm on the map, selects the bitm tag and shows the Raw Data pane, as a user does;
    ''' with Submap, selects that submap of bitmap 1.</summary>
    Private Shared Function OpenBitmap(ByVal MapPath As String, Optional ByVal Submap As Integer = -1) As MapEditor.MainForm
        Dim Form As MapEditor.MainForm = Program.Start(MapPath)
        Dim Tags As TreeView = Program.Item(Of TreeView)(Form, "trwTagViewer")
        Tags.SelectedNode = Tags.Nodes.Cast(Of TreeNode).SelectMany(Function(N) N.Nodes.Cast(Of TreeNode)).First(Function(N) N.Text = "textures\test\bitmap")
        Ui.AllControls(Form).OfType(Of Button).First(Function(B) B.Text.StartsWith("Raw") AndAlso B.Parent.GetType.Name = "NavigationBar").PerformClick()
        If Submap >= 0 Then SelectSubmap(Form, Submap)
        Return Form
    End Function

    Private Shared Sub SelectSubmap(ByVal Form As MapEditor.MainForm, ByVal Submap As Integer)
        Dim Tree As TreeView = Program.Item(Of TreeView)(Form, "trwBitmaps")
        Tree.SelectedNode = Tree.Nodes(0).Nodes(Submap)
    End Sub

    Private Shared Function Box(ByVal Form As MapEditor.MainForm, ByVal Name As String) As Control
        Return Program.Item(Of Control)(Form, Name)
    End Function

    Private Shared Sub Click(ByVal Target As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, {EventArgs.Empty})
    End Sub

    Private Shared Function Slots(ByVal MapPath As String, ByVal At As Integer) As Integer()
        Dim Bytes() As Byte = File.ReadAllBytes(MapPath)
        Return Enumerable.Range(0, 6).Select(Function(k) BitConverter.ToInt32(Bytes, TestMaps.BitmEntryAt + At + 4 * k)).ToArray
    End Function

    Private Shared Function Span(ByVal FilePath As String, ByVal Offset As Integer, ByVal Length As Integer) As Byte()
        Return File.ReadAllBytes(FilePath).Skip(Offset).Take(Length).ToArray
    End Function

    ''' <summary>Save Bitmap into Folder\out, each raw file then filled with Fill(chunk index); returns the .meta
    ''' path, for Inject Bitmap.</summary>
    Private Shared Function Exported(ByVal Form As MapEditor.MainForm, ByVal MapPath As String, ByVal ParamArray Fill() As Byte) As String
        Dim Meta As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(MapPath), "out")).FullName, "bitmap[bitm].meta")
        Program.Answer(Sub() Program.Item(Of Button)(Form, "btnSaveBitmap").PerformClick(), Meta)
        Assert.True(File.Exists(Meta))
        For Each Raw As String In Directory.GetFiles(Path.ChangeExtension(Meta, Nothing))
            File.WriteAllBytes(Raw, Enumerable.Repeat(Fill(CInt(Raw(Raw.Length - 6).ToString)), CInt(New FileInfo(Raw).Length)).ToArray)
        Next
        Return Meta
    End Function

    <Fact>
    Sub BrowsingASubmapShowsItsOffsetSizeAndLocation()
        Using Form As MapEditor.MainForm = OpenBitmap(WriteMap(&H1400, &H80, &H40000100, &H40))
            Dim Tree As TreeView = Program.Item(Of TreeView)(Form, "trwBitmaps")
            Assert.Equal({"Bitmap 1"}, Tree.Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
            Assert.Equal({"Submap 1", "Submap 2"}, Tree.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
            SelectSubmap(Form, 1)
            Assert.Equal({"100", "64", "Map: External Main Menu"}, {Box(Form, "txtBitmapOffset").Text, Box(Form, "txtBitmapSize").Text, Box(Form, "lblBitmapMap").Text})
            SelectSubmap(Form, 0)
            ' A bitmap node carries no submap: the boxes keep the last submap's values.
            Tree.SelectedNode = Tree.Nodes(0)
            Assert.Equal({"1400", "128", "Map: Internal"}, {Box(Form, "txtBitmapOffset").Text, Box(Form, "txtBitmapSize").Text, Box(Form, "lblBitmapMap").Text})
        End Using
    End Sub

    <Fact>
    Sub SaveSubmapWritesTheChunkBytes()
        Dim MapPath As String = WriteMap(Three)
        Dim Raw As String = Path.Combine(Path.GetDirectoryName(MapPath), "submap.raw")
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath, 1)
            Program.Answer(Sub() Program.Item(Of Button)(Form, "btnSaveSubmap").PerformClick(), Raw)
        End Using
        Assert.Equal(Span(MapPath, &H1480, &H40), File.ReadAllBytes(Raw))
    End Sub

    <Fact>
    Sub InjectSubmapOverwritesTheChunkUpToItsSize()
        Dim MapPath As String = WriteMap(Three)
        Dim Raw As String = Path.Combine(Path.GetDirectoryName(MapPath), "submap.raw")
        File.WriteAllBytes(Raw, Enumerable.Repeat(CByte(&HEE), &H50).ToArray)
        Dim Before() As Byte = File.ReadAllBytes(MapPath)
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath, 2)
            Program.Answer(Sub() Program.Item(Of Button)(Form, "btnInjectSubmap").PerformClick(), Raw)
            ' The file's length goes to the size box, to be written by Save Changes.
            Assert.Equal("80", Box(Form, "txtBitmapSize").Text)
        End Using
        Dim After() As Byte = File.ReadAllBytes(MapPath)
        Assert.Equal(Enumerable.Repeat(CByte(&HEE), &H40), After.Skip(&H14C0).Take(&H40))
        Assert.Equal(Before.Take(&H14C0).Concat(Before.Skip(&H1500)), After.Take(&H14C0).Concat(After.Skip(&H1500)))
    End Sub

    <Fact>
    Sub SaveChangesWritesOffsetAndSizeForTheLocationTheLabelCyclesTo()
        Dim MapPath As String = WriteMap(Three)
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath, 1)
            Box(Form, "txtBitmapOffset").Text = "1490"
            Box(Form, "txtBitmapSize").Text = "48"
            Dim Saved As New List(Of Integer)
            For Each Label As String In {"Map: Nulled Out", "Map: External Shared", "Map: External Main Menu", "Map: Internal"}
                Program.Item(Of Button)(Form, "btnSaveBitmapInfo").PerformClick()
                Saved.Add(Slots(MapPath, 28)(1))
                Click(Box(Form, "lblBitmapMap"))
                Assert.Equal(Label, Box(Form, "lblBitmapMap").Text)
            Next
            Assert.Equal({&H1490, -1, &H80001490, &H40001490}, Saved)
        End Using
        Assert.Equal({&H80, 48, &H40, 0, 0, 0}, Slots(MapPath, 52))
    End Sub

    <Fact>
    Sub SaveBitmapWritesTheMetadataAndEveryChunk()
        Dim MapPath As String = WriteMap(Three)
        Dim Meta As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(MapPath), "out")).FullName, "bitmap[bitm].meta")
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath)
            Program.Answer(Sub() Program.Item(Of Button)(Form, "btnSaveBitmap").PerformClick(), Meta)
        End Using
        ' The .meta goes to the chosen path, the raw files into that path less ".meta".
        Assert.Equal(Span(MapPath, TestMaps.BitmAt, &H100), File.ReadAllBytes(Meta))
        Assert.Contains("Reflexive|72|128|1", File.ReadAllLines(Meta & ".data"))
        For k As Integer = 0 To 2
            Assert.Equal(Span(MapPath, Three(2 * k), Three(2 * k + 1)), File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(MapPath), "out", "bitmap[bitm]", "Bitmap[0][" & k & "].raw")))
        Next
    End Sub

    <Fact>
    Sub InjectBitmapWritesInternalChunksAndLeavesExternalOnesWhereTheyAre()
        Dim MapPath As String = WriteMap(&H1400, &H80, &H40000100, &H40)
        Dim Before() As Byte = File.ReadAllBytes(MapPath)
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath)
            Dim Meta As String = Exported(Form, MapPath, &H11, &H22)
            ' The selected submap is the external one; every chunk is judged by its own location.
            SelectSubmap(Form, 1)
            Program.Answer(Sub() Program.Item(Of Button)(Form, "btnInjectBitmap").PerformClick(), Meta)
        End Using
        Assert.Equal(Enumerable.Repeat(CByte(&H11), &H80), Span(MapPath, &H1400, &H80))
        Assert.Equal(Before.Take(&H200), Span(MapPath, 0, &H200))
        Assert.Equal(Enumerable.Repeat(CByte(&H5A), &H200), File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(MapPath), "mainmenu.map")))
        Assert.Equal({&H1400, &H40000100, -1}, Slots(MapPath, 28).Take(3))
    End Sub

    <Fact>
    Sub InjectBitmapCutsABitmapCountAboveTheLoadedOne()
        Dim MapPath As String = WriteMap()
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath)
            Dim Meta As String = Exported(Form, MapPath, &H33)
            File.WriteAllBytes(Meta, TestMaps.Patch(File.ReadAllBytes(Meta), 68, 2))
            Program.Answer(Sub() Program.Item(Of Button)(Form, "btnInjectBitmap").PerformClick(), Meta)
        End Using
        Assert.Equal(1, BitConverter.ToInt32(File.ReadAllBytes(MapPath), TestMaps.BitmAt + 68))
        Assert.Equal(Enumerable.Repeat(CByte(&H33), &H100), Span(MapPath, &H1400, &H100))
    End Sub

    <Fact>
    Sub InjectBitmapWithEoFAppendsEveryChunkOfEveryBitmapAtTheEndOfTheFile()
        ' Two bitmaps: a copy of the entry, cut to its first chunk, goes 116 bytes before it; its unused size slots
        ' 1 and 2 take the count and pointer at +68.
        Dim MapPath As String = WriteMap(&H1400, &H80, &H1480, &H40)
        Dim Bytes() As Byte = File.ReadAllBytes(MapPath)
        Array.Copy(Bytes, TestMaps.BitmEntryAt, Bytes, TestMaps.BitmEntryAt - 116, 116)
        File.WriteAllBytes(MapPath, TestMaps.Patch(TestMaps.Patch(TestMaps.Patch(Bytes, TestMaps.BitmEntryAt - 116 + 32, -1), TestMaps.BitmAt + 68, 2), TestMaps.BitmAt + 72, TestMaps.Magic2 + TestMaps.BitmEntryAt - 116))
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath)
            Dim Meta As String = Exported(Form, MapPath, &H11, &H22)
            Program.Item(Of CheckBox)(Form, "chkBitmapEoF").Checked = True
            Program.Answer(Sub() Program.Item(Of Button)(Form, "btnInjectBitmap").PerformClick(), Meta)
        End Using
        Dim After() As Byte = File.ReadAllBytes(MapPath)
        ' One running offset: bitmap 2's chunks follow bitmap 1's.
        Assert.Equal({TestMaps.BspAt, -1}, Slots(MapPath, 28 - 116).Take(2))
        Assert.Equal({TestMaps.BspAt + &H80, TestMaps.BspAt + &H100, -1}, Slots(MapPath, 28).Take(3))
        Assert.Equal({&H11, &H11, &H22}, {After(TestMaps.BspAt + &H7F), After(TestMaps.BspAt + &HFF), After(TestMaps.BspAt + &H13F)})
        ' The file is padded to a multiple of 2048 bytes and its length written into the header.
        Assert.Equal(&H1800, After.Length)
        Assert.Equal(After.Length, BitConverter.ToInt32(After, 8))
    End Sub

    <Fact>
    Sub EditBitmapShiftsEachInternalChunkByteByTheBrightness()
        Dim MapPath As String = WriteMap(&H1400, &H100, &H40000100, &H40)
        Dim Before() As Byte = File.ReadAllBytes(MapPath)
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath)
            Program.Item(Of Button)(Form, "btnEditBitmap").PerformClick()
            Using Editor As Form = Application.OpenForms.OfType(Of MapEditor.BitmapEditorForm).Single
                Program.Item(Of TrackBar)(Editor, "LuminosityTrack").Value = 100
                Dim Link As LinkLabel = Program.Item(Of LinkLabel)(Editor, "LuminosityLink")
                GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Link, {New LinkLabelLinkClickedEventArgs(Link.Links(0))})
            End Using
        End Using
        ' Level 100 adds 127 - 100 = 27, up to 255; all else stays, this map's 0x100 too (the external chunk's offset).
        Dim After() As Byte = File.ReadAllBytes(MapPath)
        Assert.Equal(Before.Skip(&H1400).Take(&H100).Select(Function(B) CByte(Math.Min(255, B + 27))), After.Skip(&H1400).Take(&H100))
        Assert.Equal(Before.Take(&H1400).Concat(Before.Skip(&H1500)), After.Take(&H1400).Concat(After.Skip(&H1500)))
    End Sub

    <Fact>
    Sub LevelOfDetailSaveRewritesTheMipChunks()
        Dim MapPath As String = WriteMap(&H1400, &H80, &H1480, &H40, &H14C0, &H20, &H14E0, &H20)
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath)
            ' The designer hides the group; selecting a bitm tag shows it.
            Assert.True(Box(Form, "grpBitmapLod").Visible)
            Dim Level As TrackBar = Program.Item(Of TrackBar)(Form, "sldBitmapLod")
            ' Below the chunk count: each mip, a quarter of the one before, follows it, from a 16 x 16 x 1 chunk 0.
            Level.Value = 3
            Program.Item(Of Button)(Form, "btnSaveBitmapLod").PerformClick()
            Assert.Equal({&H1400, &H1500, &H1540, &H14E0, -1}, Slots(MapPath, 28).Take(5))
            Assert.Equal({&H80, 64, 16, &H20}, Slots(MapPath, 52).Take(4))
            ' At or above it: the offsets from chunk 6 - level on are nulled.
            Level.Value = 5
            Program.Item(Of Button)(Form, "btnSaveBitmapLod").PerformClick()
            Assert.Equal({&H1400, -1, -1, -1}, Slots(MapPath, 28).Take(4))
        End Using
    End Sub
End Class
