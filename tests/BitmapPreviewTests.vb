''' <summary>The bitmap preview and the .dds Save/Inject Texture jobs of the Raw Data Editor, run through MainForm
''' on generated Halo 2 maps whose bitmap entry is patched to a small bitmap of a known format.</summary>
Public Class BitmapPreviewTests
    ''' <summary>One 4x4 DXT1 block: colour 0 red, colour 1 blue, and colour indexes 0, 1, 2, 3 across each row.</summary>
    Private Shared ReadOnly Dxt1() As Byte = {&H0, &HF8, &H1F, &H0, &HE4, &HE4, &HE4, &HE4}
    ''' <summary>What the three shared maps hold outside the chunk: a byte of their own each.</summary>
    Private Shared ReadOnly Fills As New Dictionary(Of String, Byte) From {{"shared.map", &H11}, {"single_player_shared.map", &H22}, {"mainmenu.map", &H33}}

    ''' <summary>A map (test.map, type byte 0x140 = MapType) in a folder of its own with the three shared maps beside
    ''' it; its bitmap entry holds a Width x Height bitmap of format Code whose one chunk (Offset, the size of Data)
    ''' is Data, written at Offset's low 30 bits of the file Into.</summary>
    Private Shared Function WriteMap(ByVal Code As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Offset As Integer, ByVal Data() As Byte, Optional ByVal Into As String = "test.map", Optional ByVal MapType As Byte = 1) As String
        Dim Bytes() As Byte = TestMaps.Patch(TestMaps.Patch(TestMaps.Halo2(), TestMaps.BitmEntryAt + 4, (Height << 16) Or Width), TestMaps.BitmEntryAt + 12, Code)
        Bytes = TestMaps.Patch(TestMaps.Patch(Bytes, TestMaps.BitmEntryAt + 28, Offset), TestMaps.BitmEntryAt + 52, Data.Length)
        Bytes(&H140) = MapType
        Dim Folder As String = Directory.CreateDirectory(Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"))).FullName
        For Each Fill As KeyValuePair(Of String, Byte) In Fills
            File.WriteAllBytes(Path.Combine(Folder, Fill.Key), Enumerable.Repeat(Fill.Value, &H400).ToArray)
        Next
        File.WriteAllBytes(Path.Combine(Folder, "test.map"), Bytes)
        Using Target As New FileStream(Path.Combine(Folder, Into), FileMode.Open)
            Target.Seek(Offset And &H3FFFFFFF, SeekOrigin.Begin)
            Target.Write(Data, 0, Data.Length)
        End Using
        Return Path.Combine(Folder, "test.map")
    End Function

    ''' <summary>Starts MainForm on the map, selects the bitm tag, shows the Raw Data pane and selects Submap 1 of
    ''' Bitmap 1, as a user does.</summary>
    Private Shared Function OpenBitmap(ByVal MapPath As String) As MapEditor.MainForm
        Dim Form As MapEditor.MainForm = Program.Start(MapPath)
        Dim Tags As TreeView = Program.Item(Of TreeView)(Form, "trwTagViewer")
        Tags.SelectedNode = Tags.Nodes.Cast(Of TreeNode).SelectMany(Function(N) N.Nodes.Cast(Of TreeNode)).First(Function(N) N.Text = "textures\test\bitmap")
        Ui.AllControls(Form).OfType(Of Button).First(Function(B) B.Text.StartsWith("Raw") AndAlso B.Parent.GetType.Name = "NavigationBar").PerformClick()
        Dim Bitmaps As TreeView = Program.Item(Of TreeView)(Form, "trwBitmaps")
        Bitmaps.SelectedNode = Bitmaps.Nodes(0).Nodes(0)
        Return Form
    End Function

    Private Shared Function Click(ByVal Form As MapEditor.MainForm, ByVal Name As String, ByVal ParamArray Answers() As Object) As String
        Return Program.Answer(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Program.Item(Of Control)(Form, Name), {EventArgs.Empty}), Answers)
    End Function

    Private Shared Function Row(ByVal Image As Image, ByVal Y As Integer) As Integer()
        Return Enumerable.Range(0, Image.Width).Select(Function(X) CType(Image, Bitmap).GetPixel(X, Y).ToArgb).ToArray
    End Function

    ''' <summary>Width x Height A8R8G8B8 pixels, each (alpha 0xFF, x, y, Blue).</summary>
    Private Shared Function Argb(ByVal Width As Integer, ByVal Height As Integer, ByVal Blue As Integer) As Byte()
        Return Enumerable.Range(0, Width * Height).SelectMany(Function(i) BitConverter.GetBytes(&HFF000000 Or ((i Mod Width) << 16) Or ((i \ Width) << 8) Or Blue)).ToArray
    End Function

    <Fact>
    Sub SelectingASubmapShowsTheDecodedBitmapAndItsFormat()
        Using Form As MapEditor.MainForm = OpenBitmap(WriteMap(14, 4, 4, TestMaps.RawBitmAt, Dxt1))
            Dim Shown As Image = Program.Item(Of PictureBox)(Form, "picBitmap").Image
            Assert.Equal(New Size(4, 4), Shown.Size)
            Assert.Equal({&HFFFF0000, &HFF0000FF, &HFFAA0055, &HFF5500AA}, Row(Shown, 3))
            Assert.Equal("DXT1", Program.Item(Of Label)(Form, "lblBitmapProperties").Text)
            Assert.Equal("Swizzled bitmap with interpolated color-key transparency. Uses 4 bits per pixel.", Click(Form, "lblBitmapProperties"))
        End Using
    End Sub

    <Fact>
    Sub ClickingThePictureOpensTheFullSizePreview()
        Using Form As MapEditor.MainForm = OpenBitmap(WriteMap(11, 40, 20, TestMaps.RawBitmAt, Argb(40, 20, 7)))
            Dim Shown As Image = Nothing, Client As Size
            Dim Closer As New Timer With {.Interval = 50}
            AddHandler Closer.Tick, Sub()
                                        For Each Preview As MapEditor.BitmapPreviewForm In Application.OpenForms.OfType(Of MapEditor.BitmapPreviewForm).Where(Function(F) F.Visible).ToArray
                                            Shown = Program.Item(Of PictureBox)(Preview, "PreviewBox").Image
                                            Client = Program.Item(Of PictureBox)(Preview, "PreviewBox").Size
                                            Preview.Close()
                                        Next
                                    End Sub
            Closer.Start()
            Click(Form, "picBitmap")
            Closer.Dispose()
            Assert.Equal(New Size(40, 20), Client)
            Assert.Equal(Enumerable.Range(0, 40).Select(Function(X) &HFF000000 Or (X << 16) Or (13 << 8) Or 7), Row(Shown, 13))
        End Using
    End Sub

    <Fact>
    Sub SaveTextureWritesADdsOfTheChunk()
        Dim Data() As Byte = Enumerable.Range(0, 256).Select(Function(i) CByte((i * 7) And &HFF)).ToArray
        Dim MapPath As String = WriteMap(16, 32, 8, TestMaps.RawBitmAt, Data)
        Dim Dds As String = Path.Combine(Path.GetDirectoryName(MapPath), "out.dds")
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath)
            Program.Answer(Sub() Program.Item(Of Button)(Form, "btnSaveTexture").PerformClick(), Dds)
        End Using
        Dim Bytes() As Byte = File.ReadAllBytes(Dds)
        ' "DDS ", header size, height, width, linear size (8 x 2 blocks of 16 bytes), FourCC "DXT5".
        Assert.Equal({&H20534444, 124, 8, 32, 256}, {0, 4, 12, 16, 20}.Select(Function(At) BitConverter.ToInt32(Bytes, At)))
        Assert.Equal("DXT5", Text.Encoding.ASCII.GetString(Bytes, 84, 4))
        Assert.Equal(Data, Bytes.Skip(128))
    End Sub

    ''' <summary>The .dds holds 16 bytes more than the chunk: only the chunk's bytes change, in its own file.</summary>
    <Theory>
    <InlineData("test.map", TestMaps.RawBitmAt)>
    <InlineData("shared.map", &H80000100)>
    Sub InjectTextureWritesTheDdsDataOverTheChunk(ByVal Into As String, ByVal Offset As Integer)
        Dim MapPath As String = WriteMap(11, 8, 4, Offset, Argb(8, 4, 7), Into)
        Dim Folder As String = Path.GetDirectoryName(MapPath), Dds As String = Path.Combine(Folder, "in.dds")
        File.WriteAllBytes(Dds, Enumerable.Range(0, 128 + 128 + 16).Select(Function(i) CByte(i Mod 251)).ToArray)
        Dim Before As Dictionary(Of String, Byte()) = Directory.GetFiles(Folder, "*.map").ToDictionary(Function(F) Path.GetFileName(F), Function(F) File.ReadAllBytes(F))
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath)
            Program.Answer(Sub() Program.Item(Of Button)(Form, "btnInjectTexture").PerformClick(), Dds)
        End Using
        Array.Copy(File.ReadAllBytes(Dds), 128, Before(Into), Offset And &H3FFFFFFF, 128)
        For Each Map As String In Before.Keys
            Assert.Equal(Before(Map), File.ReadAllBytes(Path.Combine(Folder, Map)))
        Next
    End Sub

    ''' <summary>Without mainmenu.map beside the map neither texture job can run, and each says why.</summary>
    <Theory>
    <InlineData("btnSaveTexture")>
    <InlineData("btnInjectTexture")>
    Sub TextureJobsReportAMissingSharedMap(ByVal Button As String)
        Dim MapPath As String = WriteMap(11, 8, 4, TestMaps.RawBitmAt, Argb(8, 4, 7))
        File.Delete(Path.Combine(Path.GetDirectoryName(MapPath), "mainmenu.map"))
        Using Form As MapEditor.MainForm = OpenBitmap(MapPath)
            Assert.Contains("mainmenu.map", Program.Answer(Sub() Program.Item(Of Button)(Form, Button).PerformClick()))
        End Using
    End Sub

    ''' <summary>Bit 31 of a chunk offset means the shared map, single_player_shared.map for a Campaign map (type
    ''' byte 0) and shared.map otherwise; bit 30 means mainmenu.map; neither, the map itself.</summary>
    <Theory>
    <InlineData(&H80000100, 1, "shared.map")>
    <InlineData(&H80000100, 0, "single_player_shared.map")>
    <InlineData(&H40000100, 0, "mainmenu.map")>
    <InlineData(TestMaps.RawBitmAt, 0, "test.map")>
    Sub TheOffsetsTopBitsAndTheMapTypeChooseTheFileThePreviewReads(ByVal Offset As Integer, ByVal MapType As Byte, ByVal Into As String)
        Using Form As MapEditor.MainForm = OpenBitmap(WriteMap(11, 4, 4, Offset, Argb(4, 4, 9), Into, MapType))
            Assert.Equal({&HFF000209, &HFF010209, &HFF020209, &HFF030209}, Row(Program.Item(Of PictureBox)(Form, "picBitmap").Image, 2))
        End Using
    End Sub
End Class
