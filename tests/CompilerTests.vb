''' <summary>
''' Tools > Map Compiler through MainForm. The map is the generated Halo 2 one (scnr 0x1000, bitm 0x1240, last
''' tag snd! 0x1340) whose scnr also refers to itself (+0x64) and holds a reflexive (count +0x100, pointer +0x104)
''' to its own +0x180. Compiling the dumped scnr puts the new scnr at the snd!'s old place (0x1340, entry 2) and
''' the placeholder, a copy of the last tag, after it (0x1580, entry 3).
''' </summary>
Public Class CompilerTests
    Private Const NewScnr As Integer = &H1340, Placeholder As Integer = &H1580

    Private Function WriteMap() As String
        Dim Bytes() As Byte = TestMaps.Patch(TestMaps.Patch(TestMaps.Halo2(), TestMaps.ScnrAt + &H64, TestMaps.TagId(0)), TestMaps.ScnrAt + &H100, 2)
        Return TestMaps.WriteBytes(TestMaps.Patch(Bytes, TestMaps.ScnrAt + &H104, TestMaps.Magic2 + TestMaps.ScnrAt + &H180))
    End Function

    ''' <summary>Shifts the string table (when Shift), saves the scnr's meta with Recursive! into a new folder,
    ''' changes its .data (ChangeData, given the .data and the meta's path), then runs the compiler on it
    ''' answering No / Yes / No; returns the message texts.</summary>
    Private Function Compile(ByVal Form As MapEditor.MainForm, ByVal Shift As Boolean, Optional ByVal ChangeData As Func(Of String, String, String) = Nothing) As String
        If Shift Then Program.Item(Of MenuItem)(Form, "mnuShiftStrings").PerformClick()
        Dim Tree As TreeView = Program.Item(Of TreeView)(Form, "trwTagViewer")
        Tree.SelectedNode = Tree.Nodes.Cast(Of TreeNode).SelectMany(Function(N) N.Nodes.Cast(Of TreeNode)).First(Function(N) CInt(N.Tag) = 0)
        Program.Item(Of TD.Eyefinder.NavigationBar)(Form, "navRight").SelectedPane = Program.Item(Of TD.Eyefinder.NavigationPane)(Form, "panMetaFunctions")
        Program.Item(Of CheckBox)(Form, "chkRecursive").Checked = True
        Dim Dump As String = Directory.CreateDirectory(Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"))).FullName
        Program.Answer(Sub() Program.Item(Of Button)(Form, "btnSaveMeta").PerformClick(), Dump)
        Dim Meta As String = Path.Combine(Dump, "scenarios/test/test[scnr].meta")
        If ChangeData IsNot Nothing Then File.WriteAllText(Meta & ".data", ChangeData(File.ReadAllText(Meta & ".data"), Meta))
        Return Program.Answer(Sub() Program.Item(Of MenuItem)(Form, "mnuCompiler").PerformClick(), Meta, DialogResult.No, DialogResult.Yes, DialogResult.No)
    End Function

    <Fact>
    Sub CompilerAddsTheScenarioAsANewTagAndFixesItsReferences()
        Dim MapPath As String = WriteMap(), Before() As Byte = File.ReadAllBytes(MapPath)
        Using Form As MapEditor.MainForm = Program.Start(MapPath)
            Assert.StartsWith("Build Unsupported Raw Files?|Build String References?|Are the tags being built of twool format?|Start Time: ", Compile(Form, True))
            Dim Map As HaloMapStruct = Form.Map
            Assert.Equal({"scnr", "bitm", "scnr", "ugh!"}, Map.Tags.Take(Map.TagCount).Select(Function(T) T.TagType))
            Assert.Equal({"scenarios\test\test", "i've got a lovely bunch of coconuts"}, Map.Tags.Skip(2).Take(2).Select(Function(T) T.Filename))
            Assert.Equal({NewScnr, Placeholder}, Map.Tags.Skip(2).Take(2).Select(Function(T) CInt(T.MetaOffset)))
        End Using
        Dim After() As Byte = File.ReadAllBytes(MapPath)
        Assert.Equal(Before.Skip(TestMaps.ScnrAt).Take(&H240), After.Skip(TestMaps.ScnrAt).Take(&H240))
        Assert.Equal(TestMaps.TagId(1), BitConverter.ToInt32(After, NewScnr + &H44))
        ' Own ID, its reflexive and the placeholder's first pointer (the snd!'s at +36) as moved.
        Assert.Equal(TestMaps.TagId(2), BitConverter.ToInt32(After, NewScnr + &H64))
        Assert.Equal(TestMaps.Magic2 + NewScnr + &H180, BitConverter.ToInt32(After, NewScnr + &H104))
        Assert.Equal(TestMaps.Magic2 + Placeholder + &H50, BitConverter.ToInt32(After, Placeholder + 36))
    End Sub

    ''' <summary>A string the map lacks is appended to its scripts when "Build String References?" is Yes.</summary>
    <Fact>
    Sub CompilerAppendsAMissingString()
        Dim MapPath As String = WriteMap()
        Using Form As MapEditor.MainForm = Program.Start(MapPath)
            Compile(Form, True, Function(Data, Meta) Data.Replace("StringReference|32|default|7", "StringReference|32|brand_new|9"))
            Assert.Equal({Nothing, "default", "beep_string", "brand_new"}, Form.Map.Scripts.Take(Form.Map.ScriptRefCount))
        End Using
        Assert.Equal((9 << 24) Or 3, BitConverter.ToInt32(File.ReadAllBytes(MapPath), NewScnr + &H20))
    End Sub

    ''' <summary>With "Build Unsupported Raw Files?" the compiler imports each bitm's folder (ImportMapFolder): the
    ''' files go in at the index, 512 bytes apart, and their offsets fill the chunk slots (+28) of the .meta's
    ''' bitmaps (116-byte entries at +0x80) in turn, past the -1 that ends each bitmap's list.</summary>
    <Fact>
    Sub ImportingABitmapFolderFillsTheSlotsOfEveryBitmap()
        Dim Folder As String = Directory.CreateDirectory(Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"), "bitmap[bitm]")).FullName
        Dim Meta As String = Folder & ".meta", Bytes(&H1FF) As Byte
        For b As Integer = 0 To 1
            BitConverter.GetBytes(&H7777).CopyTo(Bytes, &H80 + 116 * b + 28) : BitConverter.GetBytes(-1).CopyTo(Bytes, &H80 + 116 * b + 32)
            File.WriteAllBytes(Path.Combine(Folder, "Bitmap[" & b & "][0].raw"), New Byte(&HFF) {})
        Next
        File.WriteAllBytes(Meta, Bytes)
        File.WriteAllLines(Meta & ".data", {"Filename|textures\test\bitmap", "TagType|bitm", "Reflexive|72|128|2"})
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
            Dim Index As Integer = CInt(Form.Map.PointerToIndex)
            Form.ImportMapFolder(Meta)
            Assert.Equal({Index, Index + &H200}, {0, 1}.Select(Function(b) BitConverter.ToInt32(File.ReadAllBytes(Meta), &H80 + 116 * b + 28)))
        End Using
    End Sub

    ''' <summary>The scnr, renamed "copy", refers to a new tag "other" that refers back to it: each is built once.</summary>
    <Fact>
    Sub CompilerBuildsATagReferredBackToOnce()
        Using Form As MapEditor.MainForm = Program.Start(WriteMap())
            Compile(Form, True, Function(Data, Meta)
                                    Dim Other As String = Path.Combine(Path.GetDirectoryName(Meta), "other[scnr].meta")
                                    File.Copy(Meta, Other)
                                    File.WriteAllText(Other & ".data", "Filename|scenarios\test\other|" & Other & vbCrLf & "TagType|scnr" & vbCrLf & "TagReference|96|scenarios\test\copy|scnr|" & Meta & vbCrLf)
                                    Return Data.Replace("Filename|scenarios\test\test|", "Filename|scenarios\test\copy|") & "TagReference|96|scenarios\test\other|scnr|" & Other & vbCrLf
                                End Function)
            Assert.Equal({"scenarios\test\test", "textures\test\bitmap", "scenarios\test\copy", "scenarios\test\other", "i've got a lovely bunch of coconuts"}, Form.Map.Tags.Take(Form.Map.TagCount).Select(Function(T) T.Filename))
        End Using
    End Sub

    <Fact>
    Sub CompilerRefusesAnUnshiftedMap()
        Dim MapPath As String = WriteMap(), Before() As Byte = File.ReadAllBytes(MapPath)
        Using Form As MapEditor.MainForm = Program.Start(MapPath)
            Assert.Equal("Shift the string table before attempting a compile. >_<", Compile(Form, False))
        End Using
        Assert.Equal(Before, File.ReadAllBytes(MapPath))
    End Sub
End Class
