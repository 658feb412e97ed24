''' <summary>
''' The Meta Functions pane (Save Meta, Inject Meta, "Click me to add a tag!", each with and without "Recursive!")
''' and the text plug-in fields of the Tag Editor pane, through MainForm on the generated Halo 2 map.
''' </summary>
Public Class MetaFunctionsTests
    Implements IDisposable
    ''' <summary>
    ''' Expected .data lines for the scnr tag, shared by the save and inject tests. Each line is
    ''' kind, offset and values. The string reference is at 32 (0x20) and names "default", whose
    ''' length is 7. The tag reference is at 68 (0x44), the ID word after the bitm class at 0x40.
    ''' </summary>
    Private Shared ReadOnly ScnrData() As String = {"Filename|scenarios\test\test", "TagType|scnr", "StringReference|32|default|7", "TagReference|68|textures\test\bitmap|bitm"}
    ''' <summary>Adding a tag backs the last tag up to Data\Coconuts.meta(.data) beside the program; the files a
    ''' test made there are removed after it.</summary>
    Private ReadOnly Backups() As String = {"Coconuts.meta", "Coconuts.meta.data"}.Select(Function(N) Path.Combine(Application.StartupPath, "Data", N)).Where(Function(F) Not File.Exists(F)).ToArray

    ''' <summary>
    ''' Deletes only the backups listed in Backups. Because Backups was filtered when the test was
    ''' constructed, a backup that was already beside the program survives. File.Delete does not
    ''' throw when the file is absent, so a test that added no tag passes through cleanly.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Made As String In Backups
            File.Delete(Made)
        Next
    End Sub

    ''' <summary>Opens MapPath, selects tag Index in the tree and shows the Meta Functions pane.</summary>
    Private Function Open(ByVal MapPath As String, ByVal Index As Integer) As MapEditor.MainForm
        ' The tree has two levels: group nodes, then tag nodes whose Tag holds the tag's index.
        ' First throws when no tag node has that index.
        Dim Form As MapEditor.MainForm = Program.Start(MapPath)
        Dim Tree As TreeView = Program.Item(Of TreeView)(Form, "trwTagViewer")
        Tree.SelectedNode = Tree.Nodes.Cast(Of TreeNode).SelectMany(Function(N) N.Nodes.Cast(Of TreeNode)).First(Function(N) CInt(N.Tag) = Index)
        Program.Item(Of TD.Eyefinder.NavigationBar)(Form, "navRight").SelectedPane = Program.Item(Of TD.Eyefinder.NavigationPane)(Form, "panMetaFunctions")
        ' Lets the messages queued by the pane switch run before a test clicks the pane's
        ' controls.
        Application.DoEvents()
        Return Form
    End Function

    ''' <summary>
    ''' OnClick is protected and labels have no PerformClick, so it is called through reflection;
    ''' this works for buttons and for lblRandomBox alike. Answers go to Program.Answer with the
    ''' click, and its string is what the tests compare with the expected completion text.
    ''' </summary>
    Private Function Click(ByVal Form As MapEditor.MainForm, ByVal Name As String, ByVal ParamArray Answers() As Object) As String
        Dim Target As Control = Program.Item(Of Control)(Form, Name)
        Return Program.Answer(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, {EventArgs.Empty}), Answers)
    End Function

    ''' <summary>Name in a new empty folder.</summary>
    Private Function NewPath(ByVal Name As String) As String
        ' Each call makes a fresh folder named by a 32-digit hex GUID ("N" format, no hyphens), so
        ' dumps from different tests never mix. Only the folder is created, not the file.
        Return Path.Combine(Directory.CreateDirectory(Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"))).FullName, Name)
    End Function

    ''' <summary>A matg .meta of 0x40 bytes whose reflexive at +0x14 points to its own +0x30.</summary>
    Private Function WriteMatg() As String
        ' Bytes(&H3F) has upper bound 0x3F, so the buffer holds 64 bytes.
        Dim Meta As String = NewPath("material[matg].meta"), Bytes(&H3F) As Byte
        ' Count 1 goes in the word at +0x10, just before the pointer word at +0x14. The marker
        ' goes at +0x30, the pointer's target, so a later check can find it after the tag is
        ' moved.
        BitConverter.GetBytes(1).CopyTo(Bytes, &H10) : BitConverter.GetBytes(&H44444444).CopyTo(Bytes, &H30)
        File.WriteAllBytes(Meta, Bytes)
        ' Reflexive|20|48|1 means the pointer is at 20 (0x14), the target is at 48 (0x30) and the
        ' count is 1.
        File.WriteAllLines(Meta & ".data", {"Filename|globals\test\material", "TagType|matg", "Reflexive|20|48|1"})
        Return Meta
    End Function

    ''' <summary>
    ''' Non-recursive save of the scnr (tree index 0) writes exactly its metadata bytes plus the
    ''' ScnrData lines.
    ''' </summary>
    <Fact>
    Sub SaveMetaWritesTheTagsMetadataAndItsReferences()
        Dim MapPath As String = TestMaps.WriteHalo2(), Target As String = NewPath("test[scnr].meta")
        Using Form As MapEditor.MainForm = Open(MapPath, 0)
            Assert.Equal("Complete!", Click(Form, "btnSaveMeta", Target))
        End Using
        ' 0x240 is the size of the scnr's metadata, which starts at ScnrAt.
        Assert.Equal(File.ReadAllBytes(MapPath).Skip(TestMaps.ScnrAt).Take(&H240), File.ReadAllBytes(Target))
        Assert.Equal(ScnrData, File.ReadAllLines(Target & ".data"))
    End Sub

    ''' <summary>
    ''' In recursive mode the answer is a folder, not a file. Each referenced tag is written under
    ''' that folder along its own tag name.
    ''' </summary>
    <Fact>
    Sub RecursiveSaveMetaDumpsTheReferencedTagsIntoTheFolder()
        Dim MapPath As String = TestMaps.WriteHalo2(), Dump As String = Path.GetDirectoryName(NewPath("x"))
        Using Form As MapEditor.MainForm = Open(MapPath, 0)
            Program.Item(Of CheckBox)(Form, "chkRecursive").Checked = True
            ' Recursive saving reports differently, with text that begins "Start time: " instead
            ' of "Complete!".
            Assert.StartsWith("Start time: ", Click(Form, "btnSaveMeta", Dump))
        End Using
        Dim Bitmap As String = Dump & "\textures\test\bitmap[bitm].meta"
        ' The bitm's 0x100 bytes follow the scnr's directly, at ScnrAt + 0x240.
        Assert.Equal(File.ReadAllBytes(MapPath).Skip(TestMaps.ScnrAt + &H240).Take(&H100), File.ReadAllBytes(Bitmap))
        ' Recursive .data lines carry the dump path as an extra field. The bitm's reflexive
        ' pointer is at 72 (0x48) and targets 128 (0x80).
        Assert.Equal({"Filename|textures\test\bitmap|" & Bitmap, "TagType|bitm", "Reflexive|72|128|1"}, File.ReadAllLines(Bitmap & ".data"))
        ' The scnr's tag reference line gains "|" and the path of the file the referenced tag was
        ' dumped to.
        Assert.Equal(ScnrData(3) & "|" & Bitmap, File.ReadAllLines(Dump & "\scenarios\test\test[scnr].meta.data")(3))
        ' The unpatched scnr holds no reference to the snd! tag, so that tag is not dumped.
        Assert.False(File.Exists(Dump & "\sound\test\beep[snd!].meta"))
    End Sub

    ''' <summary>The save dialog gives a path with "/"; an sbsp's folder is cut from it.</summary>
    <Fact>
    Sub SaveMetaOfAnSbspWritesItsBspReflexives()
        ' Index 1 in the tree is the sbsp, which exists only when the map is generated with
        ' WithBsp.
        Dim Target As String = NewPath("test_bsp[sbsp].meta")
        Using Form As MapEditor.MainForm = Open(TestMaps.WriteHalo2(WithBsp:=True), 1)
            Assert.Equal("Complete!", Click(Form, "btnSaveMeta", Target))
        End Using
        Assert.Equal(&H100, New FileInfo(Target).Length)
        ' 40 is 0x28 and 64 is 0x40, the sbsp's own reflexive as the .data file records it.
        Assert.Contains("BspReflexive|40|64|1", File.ReadAllLines(Target & ".data"))
    End Sub

    ''' <summary>Save Meta, alone and Recursive!, of a scnr with LongScript whose first word (none before it: 0) is
    ''' the bitm's ID or a pointer to its own +0x180: each word's line is written.</summary>
    <Theory>
    <InlineData(False, 0, &HE1750001, "TagReference|0|textures\test\bitmap|bitm")>
    <InlineData(True, 0, &HE1750001, "TagReference|0|textures\test\bitmap|bitm|")>
    <InlineData(False, 0, TestMaps.Magic2 + TestMaps.ScnrAt + &H180, "Reflexive|0|384|0")>
    <InlineData(True, 0, TestMaps.Magic2 + TestMaps.ScnrAt + &H180, "Reflexive|0|384|0")>
    <InlineData(False, &H30, &H14000002, "StringReference|48|" & TestMaps.LongScript & "|20")>
    <InlineData(True, &H30, &H14000002, "StringReference|48|" & TestMaps.LongScript & "|20")>
    Sub SaveMetaWritesTheLineOfTheWord(ByVal Recursive As Boolean, ByVal At As Integer, ByVal Word As Integer, ByVal Expected As String)
        ' Puts Word at ScnrAt + At. A word at At = 0 has nothing before it, so the reflexive case
        ' gets count 0. A string reference word holds its length in the top byte: 0x14000002 gives
        ' length 0x14 = 20, matching the expected "|20".
        Dim MapPath As String = TestMaps.WriteBytes(TestMaps.Patch(TestMaps.WithLongScript(TestMaps.Halo2()), TestMaps.ScnrAt + At, Word))
        ' Recursive mode writes the scnr under its tag-name folders; non-recursive mode writes
        ' straight to the chosen file.
        Dim Dump As String = Path.GetDirectoryName(NewPath("x")), Target As String = Dump & If(Recursive, "\scenarios\test\test[scnr].meta", "\test[scnr].meta")
        Using Form As MapEditor.MainForm = Open(MapPath, 0)
            Program.Item(Of CheckBox)(Form, "chkRecursive").Checked = Recursive
            Click(Form, "btnSaveMeta", If(Recursive, Dump, Target))
        End Using
        ' StartsWith is used because recursive lines append "|path", which is why one recursive
        ' tag reference expectation ends in "|".
        Assert.Contains(File.ReadAllLines(Target & ".data"), Function(Line) Line.StartsWith(Expected))
    End Sub

    ''' <summary>ScanReflexives on the scnr's words with a reflexive (count 1) at +0x80 to the bitm's +0x80: the whole
    ''' bitm is appended after the scnr's 0x90 words, the pointer keeps its place in it, and the bitm's own reflexive
    ''' (+0x48) is met again in the copy and points to the same place.</summary>
    <Fact>
    Sub ScanReflexivesAppendsTheWholeTagAPointerLeadsInto()
        ' Count 1 goes at scnr +0x80 and, in the next word, a pointer (map magic added) to
        ' BitmEntryAt. Per the summary above, that is the bitm's +0x80.
        Dim MapPath As String = TestMaps.WriteBytes(TestMaps.Patch(TestMaps.Patch(TestMaps.Halo2(), TestMaps.ScnrAt + &H80, 1), TestMaps.ScnrAt + &H84, TestMaps.Magic2 + TestMaps.BitmEntryAt))
        ' Values is left Nothing and Reflexives empty for the form's methods to fill or extend.
        Dim Data As String = NewPath("scan.data"), Values() As String = Nothing, Reflexives() As Reflexive = {}
        Dim Infos() As TagInfoStruct = {New TagInfoStruct With {.Filename = "scenarios\test\test", .TagType = "scnr", .MetaSize = &H240}}
        Using Form As MapEditor.MainForm = Program.Start(MapPath), Reader As New BinaryReader(File.OpenRead(MapPath)), Writer As New StreamWriter(Data)
            ' 0x90 words of 4 bytes are 0x240 bytes, the whole scnr metadata.
            Form.ReadStringArray(TestMaps.ScnrAt, &H90, Values, Reader)
            Form.ScanReflexives(0, Values, Reader, Nothing, Writer, Infos, Reflexives)
        End Using
        ' 0x40 words are 0x100 bytes: the entire bitm is appended, not just the part from the
        ' pointer's target onwards.
        Assert.Equal(&H90 + &H40, Values.Length)
        Assert.Equal(File.ReadAllBytes(MapPath).Skip(TestMaps.BitmAt).Take(&H100), Values.Skip(&H90).SelectMany(Function(V) BitConverter.GetBytes(CInt(V))))
        ' 132 is 0x84, the scnr's pointer word. 0x2C0 = 0x240 + 0x80 is where the bitm's +0x80 now
        ' sits in the combined words. 0x240 + 72 = 648 is the bitm's own pointer at +0x48 inside
        ' the copy, and it resolves to the same 0x2C0.
        Assert.Equal({"Reflexive|132|" & &H2C0, "Reflexive|" & (&H90 * 4 + 72) & "|" & &H2C0}, File.ReadAllLines(Data))
    End Sub

    <Fact>
    Sub InjectMetaWritesTheFileAndFixesItsReferences()
        ' The 256-byte file is smaller than the scnr's 0x240 bytes. 4321 marks a word that no
        ' .data line covers, and 9 marks the last injected byte.
        Dim MapPath As String = TestMaps.WriteHalo2(), Meta As String = NewPath("test[scnr].meta"), Bytes(&HFF) As Byte
        BitConverter.GetBytes(4321).CopyTo(Bytes, &H14) : Bytes(&HFF) = 9
        File.WriteAllBytes(Meta, Bytes)
        File.WriteAllLines(Meta & ".data", ScnrData)
        Using Form As MapEditor.MainForm = Open(MapPath, 0)
            Assert.Equal("Complete.", Click(Form, "btnInjectMeta", Meta))
        End Using
        Dim Scnr() As Byte = File.ReadAllBytes(MapPath).Skip(TestMaps.ScnrAt).Take(&H240).ToArray
        ' +0x14 keeps the file's 4321. +0x20 is rebuilt from "default" as length 7 in the top byte
        ' with index 1. +0x44 becomes the map's ID for the bitm.
        Assert.Equal({4321, (7 << 24) Or 1, TestMaps.TagId(1)}, {&H14, &H20, &H44}.Select(Function(At) BitConverter.ToInt32(Scnr, At)))
        ' The last injected byte stays; the rest of the tag's region is zeroed.
        Assert.Equal(9, CInt(Scnr(&HFF)))
        ' 0x240 − 0x100 = 0x140 trailing bytes of the old tag region are cleared.
        Assert.All(Scnr.Skip(&H100), Sub(B) Assert.Equal(0, CInt(B)))
    End Sub

    <Fact>
    Sub InjectMetaRefusesAFileLargerThanTheTag()
        Dim MapPath As String = TestMaps.WriteHalo2(), Meta As String = NewPath("big.meta"), Before() As Byte = File.ReadAllBytes(MapPath)
        ' New Byte(&H240) has 0x241 elements, one more than the scnr's 0x240 bytes.
        File.WriteAllBytes(Meta, New Byte(&H240) {})
        Using Form As MapEditor.MainForm = Open(MapPath, 0)
            Assert.Equal("Meta being injected is larger than the current meta. Cannot inject.", Click(Form, "btnInjectMeta", Meta))
        End Using
        ' A refused injection leaves every byte of the map as it was.
        Assert.Equal(Before, File.ReadAllBytes(MapPath))
    End Sub

    <Fact>
    Sub AddingATagInsertsItBeforeTheLastTagAndKeepsTheScriptStrings()
        Dim MapPath As String = TestMaps.WriteHalo2()
        Using Form As MapEditor.MainForm = Open(MapPath, 0)
            ' The string table must be shifted before a tag can be added;
            ' AddingATagNeedsAShiftedStringTable shows the refusal otherwise.
            Program.Item(Of MenuItem)(Form, "mnuShiftStrings").PerformClick()
            ' lblRandomBox is the label the user clicks to add a tag.
            Assert.True(Program.Item(Of Label)(Form, "lblRandomBox").Visible)
            Assert.Equal("Added tag: globals\test\material | matg without error.", Click(Form, "lblRandomBox", WriteMatg()))
            ' The new matg goes before the last tag, snd!, not at the end.
            Assert.Equal({"scnr", "bitm", "matg", "snd!"}, Form.Map.Tags.Take(Form.Map.TagCount).Select(Function(T) T.TagType))
            Dim Matg As TagInfoStruct = Form.Map.Tags(2), Bytes() As Byte = File.ReadAllBytes(MapPath)
            ' The pointer at +0x14 is rebased to the tag's new place (file offset + 0x30 + map
            ' magic), and the marker at +0x30 travels with the data. CLng makes both sides compare
            ' as Long.
            Assert.Equal({Matg.MetaOffset + &H30 + Form.Map.MapMagic, &H44444444}, {&H14, &H30}.Select(Function(At) CLng(BitConverter.ToInt32(Bytes, Matg.MetaOffset + At))))
            Dim Table As String = String.Join(vbNullChar, TestMaps.Scripts)
            ' The header word at 0x170 holds the file offset of the script strings. They must
            ' still read as the NUL-joined names after the insertion.
            Assert.Equal(Table, System.Text.Encoding.ASCII.GetString(Bytes, BitConverter.ToInt32(Bytes, &H170), Table.Length))
        End Using
    End Sub

    <Fact>
    Sub RecursiveAddingBuildsTheTagsItReferencesToo()
        Dim MapPath As String = TestMaps.WriteHalo2(), Shad As String = NewPath("shader[shad].meta")
        File.WriteAllBytes(Shad, New Byte(&H3F) {})
        ' The tag reference at 52 names the matg and, in its last field, the .meta file to build
        ' it from.
        File.WriteAllLines(Shad & ".data", {"Filename|shaders\test\shader", "TagType|shad", "TagReference|52|globals\test\material|matg|" & WriteMatg()})
        Using Form As MapEditor.MainForm = Open(MapPath, 0)
            Program.Item(Of MenuItem)(Form, "mnuShiftStrings").PerformClick()
            Program.Item(Of CheckBox)(Form, "chkRecursive").Checked = True
            Assert.Equal("Successfully built those tags!", Click(Form, "lblRandomBox", Shad))
            ' Recursive building inserts the shad and then the matg it references, both ahead of
            ' snd!.
            Assert.Equal({"scnr", "bitm", "shad", "matg", "snd!"}, Form.Map.Tags.Take(Form.Map.TagCount).Select(Function(T) T.TagType))
            ' The word at the shad's +52 must hold the newly built matg's identifier.
            Assert.Equal(CInt(Form.Map.Tags(3).Identifier), BitConverter.ToInt32(File.ReadAllBytes(MapPath), CInt(Form.Map.Tags(2).MetaOffset) + 52))
        End Using
    End Sub

    <Theory>
    <InlineData(False, "You must shift the string table (aka the string index) before adding a tag." & vbCrLf & "You may choose to do this under the 'Tools' menu.")>
    <InlineData(True, "Shift the string table before recursive building. >_<|Successfully built those tags!")>
    Sub AddingATagNeedsAShiftedStringTable(ByVal Recursive As Boolean, ByVal Expected As String)
        Dim MapPath As String = TestMaps.WriteHalo2(), Before() As Byte = File.ReadAllBytes(MapPath)
        Using Form As MapEditor.MainForm = Open(MapPath, 0)
            Program.Item(Of CheckBox)(Form, "chkRecursive").Checked = Recursive
            Assert.Equal(Expected, Click(Form, "lblRandomBox", WriteMatg()))
        End Using
        ' Neither mode writes anything to an unshifted map, not even in the recursive case that
        ' reports success.
        Assert.Equal(Before, File.ReadAllBytes(MapPath))
    End Sub

    ''' <summary>Writes Plugins\scnr.txt beside the program, runs Action with the map open and the scnr selected
    ''' in the Tag Editor pane, then removes the plug-in.</summary>
    Private Sub WithPlugin(ByVal MapPath As String, ByVal Action As Action(Of MapEditor.MainForm, TextBox()))
        ' Made records whether the Plugins folder had to be created, so cleanup removes only what
        ' this helper added.
        Dim Plugins As String = Path.Combine(Application.StartupPath, "Plugins"), Made As Boolean = Not Directory.Exists(Plugins)
        Directory.CreateDirectory(Plugins)
        ' Each field is type|name|description|offset. The offsets are 16, 20, 32, 64 and 256 into
        ' the scnr.
        File.WriteAllLines(Path.Combine(Plugins, "scnr.txt"), {"Float|Speed|How fast|16", "Integer|Count|How many|20", "Short|Half|Low half|32", "Long|Pair|Class and ID|64", "String|Label|A name|256"})
        Try
            Using Form As MapEditor.MainForm = Open(MapPath, 0)
                Program.Item(Of TD.Eyefinder.NavigationBar)(Form, "navRight").SelectedPane = Program.Item(Of TD.Eyefinder.NavigationPane)(Form, "panTagEditor")
                Action(Form, Program.Item(Of TextBox())(Form, "_pluginTextBoxes"))
            End Using
        Finally
            ' Runs even when Action's assertions fail, so a stale scnr.txt never leaks into other
            ' tests.
            If Made Then Directory.Delete(Plugins, True) Else File.Delete(Path.Combine(Plugins, "scnr.txt"))
        End Try
    End Sub

    <Fact>
    Sub APluginShowsItsFieldsOfTheSelectedTag()
        Dim MapPath As String = TestMaps.WriteHalo2()
        WithPlugin(MapPath, Sub(Form, Boxes)
                                ' Offset 64 is 0x40, the bitm class word followed by its ID, read
                                ' as one Int64.
                                Dim Pair As Long = BitConverter.ToInt64(File.ReadAllBytes(MapPath), TestMaps.ScnrAt + 64)
                                ' The Short at 32 reads the low half of the string reference word
                                ' (7 << 24) Or 1, which is 1. The String field at 256 starts at a
                                ' zero byte and shows as empty.
                                Assert.Equal({"2.5", "1234", "1", Pair.ToString, ""}, Boxes.Take(5).Select(Function(B) B.Text))
                                Assert.True(Boxes(0).Visible)
                                ' A field's label is its name followed by its type in parentheses.
                                Assert.Contains(Ui.AllControls(Form), Function(C) C.Text = "Speed (Float)")
                            End Sub)
    End Sub

    <Fact>
    Sub SaveChangesWritesThePluginFields()
        Dim MapPath As String = TestMaps.WriteHalo2()
        WithPlugin(MapPath, Sub(Form, Boxes)
                                Dim Values() As String = {"7.5", "99", "5", "12345", "hi"}
                                For i As Integer = 0 To 4
                                    Boxes(i).Text = Values(i)
                                Next
                                Program.Item(Of Button)(Form, "btnSavePlugin").PerformClick()
                            End Sub)
        ' The map is read after WithPlugin has closed the form, so the bytes reflect what the save
        ' button wrote.
        Dim Scnr() As Byte = File.ReadAllBytes(MapPath).Skip(TestMaps.ScnrAt).ToArray
        Assert.Equal(7.5F, BitConverter.ToSingle(Scnr, 16))
        Assert.Equal(99, BitConverter.ToInt32(Scnr, 20))
        Assert.Equal(5S, BitConverter.ToInt16(Scnr, 32))
        Assert.Equal(12345L, BitConverter.ToInt64(Scnr, 64))
        ' "hi" is stored as a length byte (2) followed by its characters.
        Assert.Equal({2, AscW("h"), AscW("i")}, Scnr.Skip(256).Take(3).Select(Function(B) CInt(B)))
    End Sub

    <Fact>
    Sub GetItemInfoListsThePluginFields()
        ' Each field is listed as "name: description" and ends with CRLF, including the last.
        WithPlugin(TestMaps.WriteHalo2(), Sub(Form, Boxes) Assert.Equal("Speed: How fast" & vbCrLf & "Count: How many" & vbCrLf & "Half: Low half" & vbCrLf & "Pair: Class and ID" & vbCrLf & "Label: A name" & vbCrLf,
                                                                   Click(Form, "btnPluginInfo")))
    End Sub
End Class
