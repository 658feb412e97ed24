
''' <summary>The libraries (blueGuerilla, Test Library, Xapien) on a generated Halo 2 map.</summary>
Public Class LibraryTests
    ''' <summary>
    ''' Writes a fresh generated Halo 2 map and loads it, so each test edits its own file. The two
    ''' flags go straight to TestMaps.WriteHalo2, which adds a BSP or a model tag.
    ''' </summary>
    Private Shared Function LoadedHalo2(Optional ByVal WithBsp As Boolean = False, Optional ByVal WithModel As Boolean = False) As HaloMapStruct
        Dim Map As New HaloMapStruct
        Map.MapFile = TestMaps.WriteHalo2(WithBsp, WithModel)
        Map.Load()
        Return Map
    End Function

    ''' <summary>A plugin template for the scnr tag: float, integer and string reference at their offsets.</summary>
    Private Shared Function OpenScenario(ByVal Map As HaloMapStruct) As blueGuerilla.VisualTag
        ' A new GUID file name keeps the templates of separate calls apart. The template gives the
        ' tag a size of 0x240 and places its three values at offsets counted from the start of the
        ' scnr metadata.
        Dim Template As String = Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N") & ".xml")
        File.WriteAllText(Template, "<scnr name=""Scenario"" size=""0x240"">" &
                                    "<value type=""float"" name=""Scale"" offset=""0x10""/>" &
                                    "<value type=""integer"" name=""Count"" offset=""0x14""/>" &
                                    "<value type=""stringref"" name=""Name"" offset=""0x20""/></scnr>")
        Dim Editor As New blueGuerilla.VisualTag
        ' Tag index 0 is the scnr, which is the first tag of the generated map. The map magic is
        ' passed so that pointers stored in the metadata can be turned into file offsets.
        Editor.InitialCall(Map, 0, Template, Map.MapMagic)
        Return Editor
    End Function

    Private Shared Function Field(ByVal Editor As blueGuerilla.VisualTag, ByVal Item As Integer) As TextBox
        ' Each value's text box carries its item number in Tag: 0 is Scale and 1 is Count. Single
        ' throws if no box, or more than one box, carries that number.
        Return Ui.AllControls(Editor).OfType(Of TextBox).Single(Function(Box) CInt(Box.Tag) = Item)
    End Function

    <Fact>
    Sub VisualTagShowsTheScenarioValues()
        Dim Map As HaloMapStruct = LoadedHalo2()
        Using Editor As blueGuerilla.VisualTag = OpenScenario(Map)
            Assert.Equal(TestMaps.ScnrFloat, CSng(Field(Editor, 0).Text))
            Assert.Equal(TestMaps.ScnrInteger, CInt(Field(Editor, 1).Text))
            ' The string reference word is split into length and index; the index names Scripts(1).
            Dim Reference As blueGuerilla.VisualReference = Ui.AllControls(Editor).OfType(Of blueGuerilla.VisualReference).Single
            Assert.Equal(1, Reference.Value)
            ' One of the combo boxes inside the reference control must show the script name at
            ' index 1. This ties the index half of the word to Map.Scripts.
            Assert.Contains(TestMaps.Scripts(1), Ui.AllControls(Reference).OfType(Of ComboBox).Select(Function(Box) Box.Text))
        End Using
    End Sub

    <Fact>
    Sub VisualTagSavesChangedValuesIntoTheMap()
        Dim Map As HaloMapStruct = LoadedHalo2()
        Using Editor As blueGuerilla.VisualTag = OpenScenario(Map)
            ' Edits reach the file only through the text boxes and Save. The file is read back
            ' from disk only after the editor has been disposed.
            Field(Editor, 0).Text = "-3.75"
            Field(Editor, 1).Text = "4321"
            Editor.Save()
        End Using
        Dim Bytes() As Byte = File.ReadAllBytes(Map.MapFile)
        ' File positions are ScnrAt plus the template offsets 0x10 and 0x14, because the metadata
        ' starts at ScnrAt.
        Assert.Equal(-3.75F, BitConverter.ToSingle(Bytes, TestMaps.ScnrAt + &H10))
        Assert.Equal(4321, BitConverter.ToInt32(Bytes, TestMaps.ScnrAt + &H14))
    End Sub

    ''' <summary>A scnr with nested blocks: two Squads (0x40 bytes at +0x100) whose Members (0x10 bytes at +0x180) hold
    ''' Orders (8 bytes at +0x1C0); only the first squad has members. A squad's name (string32) is its last 32 bytes.
    ''' The root adds a real and the bitm reference.</summary>
    Private Shared Function OpenSquads(ByRef Map As HaloMapStruct) As blueGuerilla.VisualTag
        ' S is the scnr's file offset and M is the same position as a map pointer. Pointer minus
        ' magic gives the file offset, so M + 0x100 points at file offset S + 0x100.
        Dim Bytes() As Byte = TestMaps.Halo2(), S As Integer = TestMaps.ScnrAt, M As Integer = TestMaps.Magic2 + TestMaps.ScnrAt
        ' The array holds offset/value pairs relative to the scnr. Squads has count 2 at 0x60 and
        ' its pointer at 0x64. Squad 0 holds 11, then the label word, then member count 1 and a
        ' pointer to +0x180, then 55. Squad 1 holds 22 at +0x140, a Members pointer to +0x1A0 and
        ' 66; its count at +0x148 is not patched. The label word is length << 24 Or 1, so
        ' "default" (7 characters) gives 0x07000001.
        Dim Words() As Integer = {&H60, 2, &H64, M + &H100, &H100, 11, &H104, (TestMaps.Scripts(1).Length << 24) Or 1, &H108, 1, &H10C, M + &H180,
                                  &H110, 55, &H140, 22, &H14C, M + &H1A0, &H150, 66, &H180, 33, &H184, 1, &H188, M + &H1C0, &H1C0, 44}
        ' The loop steps by two, so Words(i) is an offset and Words(i + 1) is its value. Patch's
        ' result is assigned back each time.
        For i As Integer = 0 To Words.Length - 1 Step 2
            Bytes = TestMaps.Patch(Bytes, S + Words(i), Words(i + 1))
        Next
        ' Squad 0's Weight is the real at squad offset +0x14, which is file offset S + 0x114.
        BitConverter.GetBytes(0.5F).CopyTo(Bytes, S + &H114)
        ' Only the first five bytes of the 32-byte name are written, so the tests check the name
        ' with StartsWith.
        System.Text.Encoding.ASCII.GetBytes("Alpha").CopyTo(Bytes, S + &H120)
        Map.MapFile = TestMaps.WriteBytes(Bytes)
        Map.Load()
        Dim Template As String = Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N") & ".xml")
        ' Each struct element gives the offset of its count/pointer pair and the size of one
        ' entry, matching the patched pairs at 0x60, squad +8 and member +4. Name (0x20) is listed
        ' before After (0x10) and Weight (0x14), so a squad's text boxes come in this order:
        ' Number, Name, After, Weight.
        File.WriteAllText(Template, "<scnr name=""Scenario"" size=""0x240""><value type=""real"" name=""Scale"" offset=""0x10""/>" &
                                    "<value type=""dependency"" name=""Bitmap"" offset=""0x40""/><struct name=""Squads"" offset=""0x60"" size=""0x40"">" &
                                    "<value type=""integer"" name=""Number"" offset=""0""/><value type=""stringref"" name=""Label"" offset=""4""/>" &
                                    "<struct name=""Members"" offset=""8"" size=""0x10""><value type=""integer"" name=""Depth"" offset=""0""/>" &
                                    "<struct name=""Orders"" offset=""4"" size=""8""><value type=""integer"" name=""Order"" offset=""0""/></struct></struct>" &
                                    "<value type=""string32"" name=""Name"" offset=""0x20""/><value type=""integer"" name=""After"" offset=""0x10""/>" &
                                    "<value type=""real"" name=""Weight"" offset=""0x14""/></struct></scnr>")
        Dim Editor As New blueGuerilla.VisualTag
        Editor.InitialCall(Map, 0, Template, Map.MapMagic)
        Return Editor
    End Function

    Private Shared Function Block(ByVal Editor As blueGuerilla.VisualTag, ByVal Name As String) As blueGuerilla.VisualReflexive
        ' Blocks are told apart by their lblName label, which shows the struct's template name.
        ' The lookup fails if two blocks share a name.
        Return Ui.AllControls(Editor).OfType(Of blueGuerilla.VisualReflexive).Single(Function(R) Program.Item(Of Label)(R, "lblName").Text = Name)
    End Function

    ''' <summary>The text boxes of a block itself (not of the blocks inside it), in template order.</summary>
    Private Shared Function Boxes(ByVal Editor As blueGuerilla.VisualTag, ByVal Name As String) As TextBox()
        ' Only the direct children of pnlMain are taken, so the boxes of nested blocks are left
        ' out. The stringref is not a text box, so Squads yields four boxes: Number, Name, After
        ' and Weight.
        Return Program.Item(Of Panel)(Block(Editor, Name), "pnlMain").Controls.OfType(Of TextBox).OrderBy(Function(Box) CInt(Box.Tag)).ToArray
    End Function

    ''' <summary>Changing a block rebuilds the blocks inside it in place, at the same height, with no message box; a
    ''' block two levels down reads its own header; reals show their values; an unknown tag name reads as -1.</summary>
    <Fact>
    Sub VisualTagShowsNestedBlocks()
        Dim Map As New HaloMapStruct
        ' DismissMessages returns the text of any message box it closed, or Nothing. Assert.Null
        ' therefore requires that no message appeared anywhere in the block.
        Assert.Null(Ui.DismissMessages(Sub()
                                           Using Editor As blueGuerilla.VisualTag = OpenSquads(Map)
                                               ' The root real at 0x10 was not patched, so it still
                                               ' holds the generated ScnrFloat.
                                               Assert.Equal(TestMaps.ScnrFloat, CSng(Boxes(Editor, "Scenario").Single.Text))
                                               ' The height is captured before any entry change so
                                               ' it can be compared after the nested blocks are
                                               ' rebuilt.
                                               Dim Squads As blueGuerilla.VisualReflexive = Block(Editor, "Squads"), Height As Integer = Squads.Height
                                               ' Boxes 0, 2 and 3 are Number, After and Weight of
                                               ' squad 0, as patched at +0x100, +0x110 and +0x114.
                                               Assert.Equal({"11", "55", "0.5"}, {Boxes(Editor, "Squads")(0).Text, Boxes(Editor, "Squads")(2).Text, Boxes(Editor, "Squads")(3).Text})
                                               Assert.StartsWith("Alpha", Boxes(Editor, "Squads")(1).Text)
                                               ' Orders is two levels down: Squads, then Members,
                                               ' then Orders. Showing 44 means the member's pointer
                                               ' at +0x188 was followed to +0x1C0.
                                               Assert.Equal("44", Boxes(Editor, "Orders").Single.Text)
                                               ' Selecting entry 1 reads the squad at +0x140, where
                                               ' Number is 22 and After is 66.
                                               Program.Item(Of ComboBox)(Squads, "cmbBlock").SelectedIndex = 1
                                               Assert.Equal({"22", "66"}, {Boxes(Editor, "Squads")(0).Text, Boxes(Editor, "Squads")(2).Text})
                                               ' The Members count of squad 1 was left unpatched,
                                               ' and its block lists no entries.
                                               Assert.Equal(0, Program.Item(Of ComboBox)(Block(Editor, "Members"), "cmbBlock").Items.Count)
                                               Program.Item(Of ComboBox)(Squads, "cmbBlock").SelectedIndex = 0
                                               ' Switching back to entry 0 must rebuild Members and
                                               ' Orders from the newly selected squad.
                                               Assert.Equal("33", Boxes(Editor, "Members").Single.Text)
                                               Assert.Equal("44", Boxes(Editor, "Orders").Single.Text)
                                               Assert.Equal(Height, Squads.Height)
                                               ' There are four blocks: the root Scenario plus
                                               ' Squads, Members and Orders. The count staying at
                                               ' four shows the rebuilt blocks replace the old ones
                                               ' instead of being added.
                                               Assert.Equal(4, Ui.AllControls(Editor).OfType(Of blueGuerilla.VisualReflexive).Count)
                                               ' Only the dependency at 0x40 has the TagReference
                                               ' format; the squad Label is a string reference.
                                               Dim Reference As blueGuerilla.VisualReference = Ui.AllControls(Editor).OfType(Of blueGuerilla.VisualReference).Single(Function(R) R.Type = blueGuerilla.VisualReference.Format.TagReference)
                                               Assert.Equal(TestMaps.TagId(1), Reference.Value)
                                               ' Typing a name that no tag in the map has must turn
                                               ' the value into -1.
                                               Program.Item(Of ComboBox)(Reference, "cmbReference").Text = "textures\test\missing"
                                               Assert.Equal(-1, Reference.Value)
                                           End Using
                                       End Sub))
    End Sub

    ''' <summary>A block change and Save write the blocks back: a string32 keeps to its 32 bytes (the next squad's Members
    ''' pointer follows) and the root's real keeps its value; a number that does not convert fails the block change but
    ''' leaves the map free to open again.</summary>
    <Fact>
    Sub VisualTagSavesNestedBlocks()
        Dim Map As New HaloMapStruct
        Using Editor As blueGuerilla.VisualTag = OpenSquads(Map)
            ' The 48 characters are more than the 32-byte string32 can hold. Changing the entry
            ' writes squad 0 back before squad 1 is shown.
            Boxes(Editor, "Squads")(1).Text = New String("x"c, 48)
            Program.Item(Of ComboBox)(Block(Editor, "Squads"), "cmbBlock").SelectedIndex = 1
            Editor.Save()
            ' The boxes now show squad 1, so leaving it tries to convert "many" into its integer
            ' and throws.
            Boxes(Editor, "Squads")(0).Text = "many"
            Assert.Throws(Of InvalidCastException)(Sub() Program.Item(Of ComboBox)(Block(Editor, "Squads"), "cmbBlock").SelectedIndex = 0)
        End Using
        ' The block is empty because opening the file read-write and closing it again is the whole
        ' check. It must succeed after the failed block change and the editor's disposal.
        Using Reopened As New FileStream(Map.MapFile, FileMode.Open)
        End Using
        Dim Bytes() As Byte = File.ReadAllBytes(Map.MapFile)
        Assert.Equal(TestMaps.ScnrFloat, BitConverter.ToSingle(Bytes, TestMaps.ScnrAt + &H10))
        ' Only the first 32 of the 48 characters reach the file at S + 0x120.
        Assert.Equal(New String("x"c, 32), System.Text.Encoding.ASCII.GetString(Bytes, TestMaps.ScnrAt + &H120, 32))
        ' Squad 1's Members pointer at +0x14C still points to +0x1A0, so the long name did not
        ' spill past squad 0's last byte at +0x13F.
        Assert.Equal(TestMaps.Magic2 + TestMaps.ScnrAt + &H1A0, BitConverter.ToInt32(Bytes, TestMaps.ScnrAt + &H14C))
    End Sub

    <Fact>
    Sub TestLibraryHidesItselfForModelTagsOnly()
        ' WithModel adds a mode tag to the generated map.
        Dim Map As HaloMapStruct = LoadedHalo2(WithModel:=True)
        ' While the library is created and loaded, the working directory holds Images\folder.ico,
        ' a 16×16 bitmap saved in PNG format. Finally restores the old directory for later tests.
        Dim WorkDir As String = Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(WorkDir, "Images"))
        Using Icon As New Bitmap(16, 16)
            Icon.Save(Path.Combine(WorkDir, "Images", "folder.ico"), Imaging.ImageFormat.Png)
        End Using
        Dim Before As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = WorkDir
        Try
            Dim Library As Plugin_Interface.IPluginLibrary = New Test_Library.DefaultControl
            Library.LibraryLoad(Map)
            ' This check makes sure the loop below meets at least one mode tag.
            Assert.Contains("mode", Map.Tags.Select(Function(T) T.TagType))
            For i As Integer = 0 To Map.TagCount - 1
                ' Each tag index is passed to TagChanged in turn. IsVisible must be False exactly
                ' for mode tags and True for all others.
                Library.TagChanged(i)
                Assert.Equal(Map.Tags(i).TagType <> "mode", Library.IsVisible)
            Next
        Finally
            Environment.CurrentDirectory = Before
        End Try
    End Sub

    ''' <summary>Xapien logs into StartupPath\Data while it is open; the folder is made for it if missing.</summary>
    <Fact>
    Sub XapienLoadsAndDrawsTheCollisionVertices()
        ' WithBsp adds the sbsp tag whose collision vertices the view loads.
        Dim Map As HaloMapStruct = LoadedHalo2(WithBsp:=True)
        Dim DataDir As String = Path.Combine(Application.StartupPath, "Data")
        ' The test remembers whether Data existed, so Finally deletes only a folder the test
        ' itself made.
        Dim MadeDataDir As Boolean = Not Directory.Exists(DataDir)
        Directory.CreateDirectory(DataDir)
        Try
            Using View As New Xapien.Xapien
                View.MapStruct = Map
                View.Show()
                ' DoEvents lets the newly shown form handle its pending window messages before its
                ' state is read.
                Application.DoEvents()
                Dim Section As Xapien.Xapien.StructureBspStruct = View.StructureBsp(0)
                Assert.Equal(TestMaps.Vertices.Length, Section.CollisionVertexCount)
                ' The first N collision vertices are compared as X, Y, Z triples against the
                ' generated ones.
                Assert.Equal(TestMaps.Vertices, Section.CollisionBsp(0).Vertices.Take(TestMaps.Vertices.Length).Select(Function(V) New Single() {V.X, V.Y, V.Z}))
                View.Render()
                ' The stand-in's vertex buffer keeps what Render streamed into it.
                Dim Stream As Microsoft.DirectX.GraphicsStream = CType(GetType(Xapien.Xapien).GetField("vertices", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(View), Microsoft.DirectX.GraphicsStream)
                Assert.Equal(TestMaps.Vertices, Stream.Values.Cast(Of Microsoft.DirectX.Direct3D.CustomVertex.TransformedColored).Select(Function(V) New Single() {V.X, V.Y, V.Z}))
                ' The buffers of one frame are released when the next frame makes its own.
                Dim Buffer As Microsoft.DirectX.Direct3D.VertexBuffer = CType(GetType(Xapien.Xapien).GetField("CollisionBspVertex", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(View), Microsoft.DirectX.Direct3D.VertexBuffer)
                View.Render()
                Assert.Throws(Of ObjectDisposedException)(Function() Buffer.Lock(0, 0, Microsoft.DirectX.Direct3D.LockFlags.None))
                ' The device takes the points' own format; the world starts as the identity, a move
                ' translates it and a middle-button drag of 90 pixels turns it by a quarter turn.
                Dim Device As Microsoft.DirectX.Direct3D.Device = CType(GetType(Xapien.Xapien).GetField("_Device", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(View), Microsoft.DirectX.Direct3D.Device)
                Assert.Equal(Microsoft.DirectX.Direct3D.CustomVertex.TransformedColored.Format, Device.VertexFormat)
                ' Each matrix is flattened row by row into 16 values rounded to 4 places. This
                ' lets the near-zero cosine of a quarter turn compare equal to 0.
                Dim Cells As Func(Of Microsoft.DirectX.Matrix, Double()) = Function(M) New Single() {M.M11, M.M12, M.M13, M.M14, M.M21, M.M22, M.M23, M.M24, M.M31, M.M32, M.M33, M.M34, M.M41, M.M42, M.M43, M.M44}.Select(Function(C) Math.Round(C, 4)).ToArray
                Assert.Equal({1.0, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}, Cells(Device.Transform.World))
                View.MoveCamera(Xapien.Xapien.MoveDirection.Forward, 4)
                ' Moving forward by 4 changes the translation row to 4, 4, 0, so both X and Y
                ' advance by 4.
                Assert.Equal({1.0, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 4, 4, 0, 1}, Cells(Device.Transform.World))
                Dim MouseMove As Reflection.MethodInfo = GetType(Xapien.Xapien).GetMethod("Xapien_MouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                ' The first move, with no button held, sets the start point (10, 20). The second,
                ' with the middle button, is a 90-pixel horizontal drag.
                MouseMove.Invoke(View, {Nothing, New MouseEventArgs(MouseButtons.None, 0, 10, 20, 0)})
                MouseMove.Invoke(View, {Nothing, New MouseEventArgs(MouseButtons.Middle, 0, 100, 20, 0)})
                ' The new world is the old world times the rotation. The translation (4, 4, 0)
                ' times the rotation rows (0,0,-1), (0,1,0) and (1,0,0) gives (0, 4, -4).
                Assert.Equal({0.0, 0, -1, 0, 0, 1, 0, 0, 1, 0, 0, 0, 0, 4, -4, 1}, Cells(Device.Transform.World))
            End Using
        Finally
            If MadeDataDir Then Directory.Delete(DataDir, True)
        End Try
    End Sub
End Class
