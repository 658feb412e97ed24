''' <summary>
''' The Tools and Resources menu jobs, About, the Test Library pane and the hex viewer, through MainForm on the
''' generated maps (Halo 2 unless said otherwise).
''' </summary>
Public Class ToolsTests
    ''' <summary>Runs Action; the first visible window Pick chooses meanwhile is handed to Reply (posted), which
    ''' fills or closes it.</summary>
    Private Shared Sub Meanwhile(ByVal Action As Action, ByVal Pick As Func(Of Form, Boolean), ByVal Reply As Action(Of Form))
        ' Done is captured by the tick closure, so the one flag records both that a window was
        ' handled and that no later tick may handle another.
        Dim Done As Boolean
        ' The timer fires on the UI thread while a modal dialog's message loop runs inside Action,
        ' so it can see and answer windows that Action is still blocked on. Using disposes it
        ' after Action returns, so it cannot tick into the next test.
        Using Watcher As New Timer With {.Interval = 50}
            AddHandler Watcher.Tick, Sub()
                                         ' Open windows are scanned afresh on each tick. Visible
                                         ' filters out forms that were created but not yet shown.
                                         Dim Shown As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(F) F.Visible AndAlso Pick(F))
                                         ' The Done check comes first, so once one window has been
                                         ' answered, a window left open across later ticks never
                                         ' gets a second Reply.
                                         If Done OrElse Shown Is Nothing Then Return
                                         Done = True
                                         ' BeginInvoke posts Reply to the chosen window's queue,
                                         ' so it runs after this tick handler has returned. A
                                         ' Close issued from there ends that window's ShowDialog
                                         ' and lets Action continue.
                                         Shown.BeginInvoke(New MethodInvoker(Sub() Reply(Shown)))
                                     End Sub
            ' The timer must start before Action, because Action may not return until the window
            ' it opens has been answered.
            Watcher.Start()
            Action()
        End Using
        ' The test fails here if no window that Pick accepts became visible at any tick while
        ' Action ran.
        Assert.True(Done)
    End Sub

    ''' <summary>Clicks the menu item Name; an input box it shows gets Typed; the rest as Program.Answer.</summary>
    Private Shared Function Menu(ByVal Form As MapEditor.MainForm, ByVal Name As String, ByVal Typed As String, ByVal ParamArray Answers() As Object) As String
        ' The click is wrapped as an Action so that it can run either directly under
        ' Program.Answer or inside Meanwhile.
        Dim Click As Action = Sub() Program.Item(Of MenuItem)(Form, Name).PerformClick()
        ' With no Typed text, the click and the answers are handed to Program.Answer unchanged,
        ' and no input box is watched for.
        If Typed Is Nothing Then Return Program.Answer(Click, Answers)
        ' The input box is a plain Form with a text box and an OK accept button.
        Return Program.Answer(Sub() Meanwhile(Click, Function(F) F.GetType Is GetType(Form), Sub(Box)
                                                                                               ' Single throws unless the box holds exactly one
                                                                                               ' TextBox, anywhere in its control tree.
                                                                                               Ui.AllControls(Box).OfType(Of TextBox).Single.Text = Typed
                                                                                               ' Pressing the accept button, rather than closing
                                                                                               ' the box, makes it return the typed text as though
                                                                                               ' OK had been clicked.
                                                                                               CType(Box.AcceptButton, Button).PerformClick()
                                                                                           End Sub), Answers)
    End Function

    Private Shared Function NewFolder() As String
        ' A GUID in "N" format gives 32 hex digits with no hyphens, so every call makes a fresh,
        ' uniquely named folder under TestMaps.Folder.
        Return Directory.CreateDirectory(Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"))).FullName
    End Function

    Private Shared Function Word(ByVal Bytes() As Byte, ByVal At As Integer) As Integer
        ' BitConverter reads the four bytes at At in the machine's byte order.
        Return BitConverter.ToInt32(Bytes, At)
    End Function

    <Fact>
    Sub ChecksumRecalculatorWritesTheXorOfEveryWordAfterTheHeader()
        ' Expected starts at zero, and it is XORed with each word in turn.
        Dim MapPath As String = TestMaps.WriteHalo2(), Expected As Integer
        ' Step 4 with an inclusive bound of Length - 4 covers every whole word from 0x800 on. For
        ' example, a 0x1000-byte file gives 0x200 words.
        For At As Integer = &H800 To New FileInfo(MapPath).Length - 4 Step 4
            Expected = Expected Xor Word(File.ReadAllBytes(MapPath), At)
        Next
        Using Form As MapEditor.MainForm = Program.Start(MapPath)
            ' Hex gives uppercase digits with no leading zeros, so the expected text carries the
            ' same value as the message that the menu answers.
            Assert.Equal("Wrote checksum 0x" & Hex(Expected), Menu(Form, "mnuChecksums", Nothing))
            Assert.Equal("Hash - 0x" & Hex(Expected), Program.Item(Of Label)(Form, "lblCRC").Text)
        End Using
        ' The checksum word sits at byte 720, which is below 0x800. Writing it there therefore
        ' leaves the XOR it records unchanged.
        Assert.Equal(Expected, Word(File.ReadAllBytes(MapPath), 720))
    End Sub

    ''' <summary>The names (0x900) and scripts (0x800) are copied, each 2048-aligned, to the old end (0x1600).</summary>
    <Fact>
    Sub ShiftStringTableCopiesNamesAndScriptsToTheEnd()
        ' Before is read before the form opens, so the copied ranges can be compared with the
        ' original bytes.
        Dim MapPath As String = TestMaps.WriteHalo2(), Before() As Byte = File.ReadAllBytes(MapPath)
        Using Form As MapEditor.MainForm = Program.Start(MapPath)
            ' The first click answers nothing and hides the item. The test then expects a second
            ' PerformClick on the hidden item to report that the table was already shifted, with
            ' the file left as it was.
            Assert.Null(Menu(Form, "mnuShiftStrings", Nothing))
            Assert.False(Program.Item(Of MenuItem)(Form, "mnuShiftStrings").Visible)
            Assert.Equal("It appears as though this maps string table was already shifted.", Menu(Form, "mnuShiftStrings", Nothing))
        End Using
        Dim After() As Byte = File.ReadAllBytes(MapPath)
        ' The names take 0x800 bytes (0x1600 to 0x1E00) and the scripts take 0xA00 bytes (0x1E00
        ' to 0x2800), so the file grows from 0x1600 to 0x2800.
        Assert.Equal(&H2800, After.Length)
        ' The words at these header offsets are compared pairwise with the expected list: 8 holds
        ' the new length, 0x2C4 the names' new place, 0x170 the scripts' new place, and the words
        ' at 0x18 and 0x1C each grow by 0x1000.
        Assert.Equal({&H2800, &H1600, &H1E00, &H400 + &H1000, &HA00 + &H1000}, {8, &H2C4, &H170, &H18, &H1C}.Select(Function(At) Word(After, At)))
        ' Only the first 0x100 bytes of each block are compared.
        Assert.Equal(Before.Skip(&H900).Take(&H100), After.Skip(&H1600).Take(&H100))
        Assert.Equal(Before.Skip(&H800).Take(&H100), After.Skip(&H1E00).Take(&H100))
    End Sub

    ''' <summary>The padding runs from the end of the index's tag entries (0xA74) to the scnr's meta (0x1000).</summary>
    <Fact>
    Sub ZeroOutPaddingClearsTheGapBeforeTheFirstMeta()
        Dim Bytes() As Byte = TestMaps.Halo2()
        ' To is inclusive, so byte 0x1000 is filled too and serves as a marker that the clearing
        ' stops before the meta.
        For At As Integer = &HA74 To &H1000
            Bytes(At) = &HAB
        Next
        Dim MapPath As String = TestMaps.WriteBytes(Bytes)
        Using Form As MapEditor.MainForm = Program.Start(MapPath)
            Menu(Form, "mnuZeroPad", Nothing)
        End Using
        Dim After() As Byte = File.ReadAllBytes(MapPath)
        ' The whole gap of 0x1000 - 0xA74 = 0x58C bytes must be zero.
        Assert.All(After.Skip(&HA74).Take(&H1000 - &HA74), Sub(B) Assert.Equal(0, CInt(B)))
        ' The bytes before the gap must stay byte-for-byte the same.
        Assert.Equal(Bytes.Take(&HA74), After.Take(&HA74))
        Assert.Equal(&HAB, CInt(After(&H1000)))
    End Sub

    <Fact>
    Sub LocationInformationNamesTheTagHoldingTheOffset()
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
            ' "1250" is typed into the input box, and the answer names the tag holding that offset
            ' and the offset within it.
            Assert.Equal("Tag: bitm -- textures\test\bitmap" & vbCrLf & "Offset: 0x10", Menu(Form, "mnuFindLocation", "1250"))
            ' An empty input gives no answer at all.
            Assert.Null(Menu(Form, "mnuFindLocation", ""))
        End Using
    End Sub

    <Fact>
    Sub ExportStructureXmlListsTheRawOffsetsOfEachTag()
        Dim Xml As String = Path.Combine(NewFolder(), "structure.xml")
        ' The model and its raw data are generated into the map, so the XML lists three tags.
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2(WithModel:=True, ModelRaw:=True))
            ' The XML path goes to Program.Answer as the answer to the menu's prompt.
            Menu(Form, "mnuExportStructureXml", Nothing, Xml)
        End Using
        Dim Entries() As MapEditor.MainForm.ScriptEntry
        Using Reader As New StreamReader(Xml)
            ' The XML is read back as an array of ScriptEntry, the same shape as the handwritten
            ' file in the next test.
            Entries = CType(New Xml.Serialization.XmlSerializer(GetType(MapEditor.MainForm.ScriptEntry())).Deserialize(Reader), MapEditor.MainForm.ScriptEntry())
        End Using
        ' SelectMany flattens each entry's nested offset lists into one comma-joined string. For
        ' example, the bitm's raw is at 5120 = 0x1400.
        Assert.Equal({"bitm textures\test\bitmap 5120", "mode objects\test\model 5888", "snd! sound\test\beep 5376"},
                     Entries.Select(Function(E) E.Source & " " & E.Name & " " & String.Join(",", E.Indexes.SelectMany(Function(I) I))))
    End Sub

    ''' <summary>The bitm is in the XML, the snd! is not: the bitm's chunk offset becomes the XML's value with the
    ''' shared flag, the snd! is listed.</summary>
    <Fact>
    Sub ReReferenceMapPointsRawDataIntoTheSharedMap()
        ' Listed collects the list window's title and its node texts, joined by "|", for checking
        ' after the form is gone.
        Dim MapPath As String = TestMaps.WriteHalo2(), Xml As String = Path.Combine(NewFolder(), "shared.xml"), Listed As String = Nothing
        ' The shared XML has a single entry, which maps the bitmap's raw data to offset 12345.
        File.WriteAllText(Xml, "<ArrayOfScriptEntry><ScriptEntry><Name>textures\test\bitmap</Name><Source>bitm</Source>" &
                               "<Indexes><ArrayOfInt><int>12345</int></ArrayOfInt></Indexes></ScriptEntry></ArrayOfScriptEntry>")
        Using Form As MapEditor.MainForm = Program.Start(MapPath)
            ' The menu's run is watched for a ListForm, which is read and then closed so that the
            ' menu can finish.
            Meanwhile(Sub() Menu(Form, "mnuReReference", Nothing, Xml), Function(F) TypeOf F Is MapEditor.ListForm,
                      Sub(List)
                          ' Only top-level nodes are read: one per tag that the XML did not cover.
                          Listed = List.Text & "|" & String.Join(",", Program.Item(Of TreeView)(List, "ListTree").Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
                          List.Close()
                      End Sub)
        End Using
        ' Adding Integer.MinValue sets the top bit, so 12345 = 0x3039 is stored as the word
        ' 0x80003039.
        Assert.Equal(12345 + Integer.MinValue, Word(File.ReadAllBytes(MapPath), TestMaps.BitmEntryAt + 28))
        Assert.StartsWith("UnReReferenced Files (", Listed)
        Assert.EndsWith("|snd! -- sound\test\beep", Listed)
    End Sub

    ''' <summary>model[0].raw goes in at the typed offset (the old end, 0x1800), padded to 512; its offset and length go
    ''' to the .meta's entry (reflexive at 0x30: +56, +60), the word after them stays.</summary>
    <Fact>
    Sub AddRawDataWritesTheModelPartsAndPointsTheMetaAtThem()
        ' The .meta file's name carries the tag type in brackets. Its raw data is looked for in a
        ' folder with the same name minus ".meta".
        Dim MapPath As String = TestMaps.WriteHalo2(WithModel:=True, ModelRaw:=True), Meta As String = Path.Combine(NewFolder(), "model[mode].meta")
        ' Raw holds 0x50 bytes (1, 4, 7, ...). Entry has upper bound 0x8F, so it is 0x90 bytes
        ' long.
        Dim Raw() As Byte = Enumerable.Range(0, &H50).Select(Function(i) CByte(i * 3 + 1)).ToArray, Entry(&H8F) As Byte
        ' A marker is placed in the word after the offset and length, to prove that it is left
        ' alone.
        BitConverter.GetBytes(&H12345678).CopyTo(Entry, &H30 + 64)
        File.WriteAllBytes(Meta, Entry)
        File.WriteAllLines(Meta & ".data", {"Filename|objects\test\model", "TagType|mode", "Reflexive|40|48|1"})
        File.WriteAllBytes(Path.Combine(Directory.CreateDirectory(Meta.Replace(".meta", "")).FullName, "model[0].raw"), Raw)
        Using Form As MapEditor.MainForm = Program.Start(MapPath)
            ' With an empty offset typed, the file keeps its length of 0x1800.
            Menu(Form, "mnuAddRawToEnd", "", Meta)
            Assert.Equal(&H1800, New FileInfo(MapPath).Length)
            Menu(Form, "mnuAddRawToEnd", "1800", Meta)
        End Using
        Dim After() As Byte = File.ReadAllBytes(MapPath)
        ' 0x50 bytes padded to 512 take 0x200 bytes, so the file grows from 0x1800 to 0x1A00.
        Assert.Equal(&H1A00, After.Length)
        Assert.Equal(&H1A00, Word(After, 8))
        Assert.Equal(Raw, After.Skip(&H1800).Take(&H50))
        ' The .meta is re-read from disk, so this checks what was written back to it.
        Assert.Equal({&H1800, &H50, &H12345678}, {56, 60, 64}.Select(Function(At) Word(File.ReadAllBytes(Meta), &H30 + At)))
    End Sub

    ''' <summary>Building the map file from a folder (BuildMapFile) appends each file at the end, padded to 512, logs
    ''' where, and writes the new length as the 4-byte word at 8; the word at 12 stays.</summary>
    <Fact>
    Sub BuildMapFileAppendsTheFilesAndWritesTheLength()
        ' The word at 12 is patched to 0x5A5A as a marker that only the length word at 8 changes.
        Dim MapPath As String = TestMaps.WriteBytes(TestMaps.Patch(TestMaps.Halo2(), 12, &H5A5A)), Folder As String = NewFolder(), Log As String = Path.Combine(NewFolder(), "log.txt")
        ' New Byte(&H50) has upper bound 0x50, so it is 0x51 bytes long. Padded to 512, it takes
        ' 0x200 bytes, from 0x1600 to 0x1800.
        File.WriteAllBytes(Path.Combine(Folder, "model.raw"), New Byte(&H50) {})
        Using Form As MapEditor.MainForm = Program.Start(MapPath)
            ' BuildMapFile is called directly, without any menu or dialog.
            Form.BuildMapFile(Folder, Log)
        End Using
        Dim After() As Byte = File.ReadAllBytes(MapPath)
        Assert.Equal({&H1800, &H1800, &H5A5A}, {After.Length, Word(After, 8), Word(After, 12)})
        ' The log's single line gives the old end, 0x1600, as where the file was put.
        Assert.Equal({"Submodel #0: 0x1600"}, File.ReadAllLines(Log))
    End Sub

    <Fact>
    Sub DumpMemoryWritesTheLoadedArraysBesideTheProgram()
        ' The dump is written under the program's own folder, not under the test maps' folder.
        Dim MapPath As String = TestMaps.WriteHalo1(), Dump As String = Path.Combine(Application.StartupPath, "Data", "Dump")
        ' Made records whether this test created the Dump folder, so that cleanup never deletes a
        ' folder that existed before.
        Dim Made As Boolean = Not Directory.Exists(Dump)
        Try
            Using Form As MapEditor.MainForm = Program.Start(MapPath)
                Menu(Form, "mnuDumpMemory", Nothing)
                ' The dumped metadata must equal the first three tags' metadata, concatenated in
                ' tag order.
                Assert.Equal(Form.Map.Tags.Take(3).SelectMany(Function(T) T.Metadata), File.ReadAllBytes(Path.Combine(Dump, "Metadata.bin")))
                Assert.Equal(Form.Map.Index, File.ReadAllBytes(Path.Combine(Dump, "Index.bin")))
            End Using
            ' The map header dump must be the file's first 2048 bytes. This is checked after the
            ' form is disposed.
            Assert.Equal(File.ReadAllBytes(MapPath).Take(2048), File.ReadAllBytes(Path.Combine(Dump, "Map Header.bin")))
        Finally
            If Made AndAlso Directory.Exists(Dump) Then Directory.Delete(Dump, True)
        End Try
    End Sub

    ''' <summary>Checked, the item makes Inject Meta show the report of the pointers it fixed.</summary>
    <Fact>
    Sub InconsistancyReportMakesInjectMetaReport()
        Dim Meta As String = Path.Combine(NewFolder(), "test[scnr].meta")
        File.WriteAllBytes(Meta, New Byte(&HFF) {})
        ' The .data file declares one tag reference, at 68, so the report counts one reference,
        ' which is also fixed.
        File.WriteAllLines(Meta & ".data", {"Filename|scenarios\test\test", "TagType|scnr", "TagReference|68|textures\test\bitmap|bitm"})
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
            ' Clicking the item toggles it to Checked.
            Menu(Form, "mnuInconsistancies", Nothing)
            Assert.True(Program.Item(Of MenuItem)(Form, "mnuInconsistancies").Checked)
            Dim Tree As TreeView = Program.Item(Of TreeView)(Form, "trwTagViewer")
            ' Tag nodes are the children of the root nodes, each holding its tag index in Tag.
            ' Index 0 is picked here.
            Tree.SelectedNode = Tree.Nodes.Cast(Of TreeNode).SelectMany(Function(N) N.Nodes.Cast(Of TreeNode)).First(Function(N) CInt(N.Tag) = 0)
            Program.Item(Of TD.Eyefinder.NavigationBar)(Form, "navRight").SelectedPane = Program.Item(Of TD.Eyefinder.NavigationPane)(Form, "panMetaFunctions")
            ' DoEvents lets the pane switch and the selection handlers run before Inject is
            ' pressed.
            Application.DoEvents()
            ' The .meta path goes to Program.Answer as the file to inject.
            Assert.Equal("Total Reflexives: 0" & vbCrLf & "Reflexives Fixed: 0" & vbCrLf & "Total Tag References: 1" & vbCrLf & "Tag References Fixed: 1" & vbCrLf &
                         "Total String References: 0" & vbCrLf & "String References Fixed: 0" & vbCrLf & vbCrLf & "Operation completed successfully.|Complete.",
                         Program.Answer(Sub() Program.Item(Of Button)(Form, "btnInjectMeta").PerformClick(), Meta))
        End Using
    End Sub

    ''' <summary>Mono keeps ClassesRoot in its machine store, which MONO_REGISTRY_PATH moves to a temp folder.</summary>
    <Fact>
    Sub SetAsDefaultEditorRegistersTheProgramForMaps()
        ' The variable has to be set before ClassesRoot is first read, so the keys land in a fresh
        ' temp folder.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", NewFolder())
        Dim Root As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        ' The test starts with no .map key in the redirected store.
        Assert.Null(Root.OpenSubKey(".map"))
        Try
            Using Form As MapEditor.MainForm = Program.Start()
                ' Answering No must leave the registry untouched.
                Menu(Form, "mnuDefaultEditor", Nothing, DialogResult.No)
                Assert.Null(Root.OpenSubKey(".map"))
                Assert.Equal("Are you sure you want to set ADI as your default map editor?", Menu(Form, "mnuDefaultEditor", Nothing, DialogResult.Yes))
            End Using
            ' The default values of the four keys are checked: the extension, the type name, the
            ' quoted open command and the icon.
            Assert.Equal({"ADI", "Halo Map File", """" & Application.ExecutablePath & """ ""%1""", Application.ExecutablePath & ",0"},
                         {".map", "ADI", "ADI\shell\open\command", "ADI\DefaultIcon"}.Select(Function(Key) CStr(Root.OpenSubKey(Key).GetValue(""))))
        Finally
            ' Both key trees are removed even if an assert fails, so later runs start clean.
            If Root.OpenSubKey("ADI") IsNot Nothing Then Root.DeleteSubKeyTree("ADI")
            If Root.OpenSubKey(".map") IsNot Nothing Then Root.DeleteSubKeyTree(".map")
        End Try
    End Sub

    <Fact>
    Sub AboutShowsTheAboutBox()
        Dim Shown As String = Nothing
        Using Form As MapEditor.MainForm = Program.Start()
            ' The menu's run is watched for the AboutForm, which is read and then closed so that
            ' the click can return.
            Meanwhile(Sub() Menu(Form, "mnuAbout", Nothing), Function(F) TypeOf F Is MapEditor.AboutForm, Sub(About)
                                                                                                             Shown = About.Text
                                                                                                             About.Close()
                                                                                                         End Sub)
        End Using
        Assert.Equal("About ADI", Shown)
    End Sub

    <Fact>
    Sub TestLibraryPaneShowsTheSelectedTag()
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
            ' Tag 2 is the snd! tag, so the pane should show its name and type.
            Program.Item(Of TreeView)(Form, "trwTagViewer").SelectedNode = Form.Map.Tags(2).Node
            Dim Bar As TD.Eyefinder.NavigationBar = Program.Item(Of TD.Eyefinder.NavigationBar)(Form, "navRight")
            ' The pane is picked by its text, and Single requires exactly one pane with that text.
            Bar.SelectedPane = Bar.Controls.OfType(Of TD.Eyefinder.NavigationPane).Single(Function(P) P.Text = "Test Library")
            ' DoEvents lets the pane build its content for the selected tag.
            Application.DoEvents()
            Dim Library As Control = Bar.SelectedPane.Controls.OfType(Of Test_Library.DefaultControl).Single
            Assert.Equal("sound\test\beep" & vbCrLf & "snd!", Program.Item(Of Label)(Library, "Label1").Text)
        End Using
    End Sub

    ''' <summary>Double-clicks tag Index's node (as Mono's tree raises it on the second mouse-up) and returns the hex
    ''' viewer it opens.</summary>
    Private Shared Function OpenHexViewer(ByVal Form As MapEditor.MainForm, ByVal Index As Integer) As Form
        Dim Tree As TreeView = Program.Item(Of TreeView)(Form, "trwTagViewer")
        Dim Node As TreeNode = Tree.Nodes.Cast(Of TreeNode).SelectMany(Function(N) N.Nodes.Cast(Of TreeNode)).First(Function(N) CInt(N.Tag) = Index)
        ' OnNodeMouseDoubleClick is protected, so reflection raises it directly with a click count
        ' of 2.
        GetType(TreeView).GetMethod("OnNodeMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Tree, {New TreeNodeMouseClickEventArgs(Node, MouseButtons.Left, 2, 0, 0)})
        ' DoEvents lets the viewer open before it is looked up.
        Application.DoEvents()
        ' Single fails if no viewer, or more than one, is open.
        Return Application.OpenForms.OfType(Of MapEditor.HexViewerForm).Single
    End Function

    <Fact>
    Sub DoubleClickingATagShowsItsMetaAsHexWords()
        ' Using disposes its resources in reverse order, so the viewer closes before the main
        ' form.
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2()), Viewer As Form = OpenHexViewer(Form, 0)
            Dim Lines() As String = Program.Item(Of RichTextBox)(Viewer, "HexBox").Text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            ' 0x240 bytes shown 16 to a line give 36 lines. RemoveEmptyEntries drops the blank
            ' lines.
            Assert.Equal(&H240 \ 16, Lines.Length)
            Assert.Equal("40200000 000004D2 00000000 00000000", Lines(1).Trim)
            Assert.Equal("6269746D " & Hex(TestMaps.TagId(1)) & " 00000000 00000000", Lines(4).Trim)
        End Using
    End Sub

    ''' <summary>Selects the first Word in the viewer's hex box, clicks Interpret and hands the modal Hex Properties to
    ''' Reply; returns the hex box.</summary>
    Private Shared Function Interpret(ByVal Viewer As Form, ByVal Word As String, ByVal Reply As Action(Of Form)) As RichTextBox
        Dim Box As RichTextBox = Program.Item(Of RichTextBox)(Viewer, "HexBox")
        ' IndexOf takes the first place where Word appears in the text.
        Box.Select(Box.Text.IndexOf(Word), Word.Length)
        Meanwhile(Sub() Program.Item(Of MenuItem)(Viewer, "InterpretItem").PerformClick(), Function(F) TypeOf F Is MapEditor.HexPropertiesForm, Reply)
        Return Box
    End Function

    ''' <summary>1.0 at +0x30, FFFE (a negative short, so no script) as the low half of +0x34 and the bitm's ID at +0x44;
    ''' a value that is no tag's ID names no tag. Hex Properties closed with no link leaves the text as it was.</summary>
    <Theory>
    <InlineData("3F800000", "FloatTextBox", "1", "")>
    <InlineData("FFFE", "ShortTextBox", "-2", "Unavailable.")>
    <InlineData("E1750001", "TagComboBox", "textures\test\bitmap", "")>
    <InlineData("3F800000", "TagComboBox", "Not Available", "")>
    <InlineData("FFFE", "TagComboBox", "Not Available", "Unavailable.")>
    Sub InterpretShowsTheSelectedWordAsEachType(ByVal Word As String, ByVal Name As String, ByVal Expected As String, ByVal Script As String)
        ' Both words are patched into the scnr meta, which is tag 0, so the hex viewer shows them.
        Dim MapPath As String = TestMaps.WriteBytes(TestMaps.Patch(TestMaps.Patch(TestMaps.Halo2(), TestMaps.ScnrAt + &H30, &H3F800000), TestMaps.ScnrAt + &H34, &H9FFFE))
        Dim Shown As String = Nothing, ShownScript As String = Nothing
        Using Form As MapEditor.MainForm = Program.Start(MapPath), Viewer As Form = OpenHexViewer(Form, 0)
            ' The text is saved so that closing Hex Properties with no link can be shown to leave
            ' it unchanged.
            Dim Text As String = Program.Item(Of RichTextBox)(Viewer, "HexBox").Text
            Dim Box As RichTextBox = Interpret(Viewer, Word, Sub(Properties)
                                                                 Shown = Program.Item(Of Control)(Properties, Name).Text
                                                                 ShownScript = Program.Item(Of Control)(Properties, "ScriptComboBox").Text
                                                                 Properties.Close()
                                                             End Sub)
            Assert.Equal({Expected, Script}, {Shown, ShownScript})
            Assert.Equal(Text, Box.Text)
        End Using
    End Sub

    ''' <summary>A link's value replaces the selected word 000004D2 (+0x14) and closes Hex Properties: the Single's 32 bits,
    ''' the letters' codes, the pointer word (magic 0x10000000 + meta 0x1000 + place), the short's 16 bits, the index of
    ''' script s10 of the map's twelve (s0 to s11), all in hex.</summary>
    <Theory>
    <InlineData("FloatLink", "FloatTextBox", "1", "3F800000")>
    <InlineData("AsciiLink", "AsciiTextBox", "abcd", "61626364")>
    <InlineData("PointerLink", "PointerTextBox", "16", "10001010")>
    <InlineData("ShortLink", "ShortTextBox", "-2", "FFFE")>
    <InlineData("ScriptLink", "ScriptComboBox", "s10", "A")>
    Sub HexPropertiesLinksReplaceTheSelection(ByVal Link As String, ByVal Name As String, ByVal Typed As String, ByVal Expected As String)
        ' Left starts True, so the test fails if Reply never runs.
        Dim Left As Boolean = True
        ' The word at 0x164 is set to 12, matching the twelve names written below.
        Dim Bytes() As Byte = TestMaps.Patch(TestMaps.Halo2(), &H164, 12)
        ' "s0" to "s11" are written at 0x800, each ended by a NUL.
        Text.Encoding.ASCII.GetBytes(String.Join(vbNullChar, Enumerable.Range(0, 12).Select(Function(i) "s" & i)) & vbNullChar).CopyTo(Bytes, &H800)
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteBytes(Bytes)), Viewer As Form = OpenHexViewer(Form, 0)
            Dim Box As RichTextBox = Interpret(Viewer, "000004D2", Sub(Properties)
                                                                       Program.Item(Of Control)(Properties, Name).Text = Typed
                                                                       Dim Label As LinkLabel = Program.Item(Of LinkLabel)(Properties, Link)
                                                                       ' OnLinkClicked is protected, so reflection raises
                                                                       ' the first link's click directly.
                                                                       GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Label, {New LinkLabelLinkClickedEventArgs(Label.Links(0))})
                                                                       ' Visibility is read right after the link, before
                                                                       ' this code closes the window itself.
                                                                       Left = Properties.Visible
                                                                       Properties.Close()
                                                                   End Sub)
            Assert.False(Left)
            Assert.Equal("40200000 " & Expected & " 00000000 00000000", Box.Text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)(1).Trim)
        End Using
    End Sub

    <Fact>
    Sub HighlightBlockHighlightsTheSelection()
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2()), Viewer As Form = OpenHexViewer(Form, 0)
            Dim Box As RichTextBox = Program.Item(Of RichTextBox)(Viewer, "HexBox"), At As Integer = Box.Text.IndexOf("000004D2")
            Box.Select(At, 8)
            Program.Item(Of MenuItem)(Viewer, "HighlightItem").PerformClick()
            Dim Colors As New List(Of Color)
            ' At and At + 7 are the first and last digits of the word. Position 0 lies before it,
            ' and At + 9 lies past the space after it.
            For Each Start As Integer In {At, At + 7, 0, At + 9}
                Box.Select(Start, 1)
                Colors.Add(Box.SelectionColor)
            Next
            ' Only the selected word turns red, while the rest keeps the box's fore color.
            Assert.Equal({Color.Red, Color.Red, Box.ForeColor, Box.ForeColor}, Colors)
        End Using
    End Sub

    ''' <summary>0x000004D2 is the 6th word: byte 0x14; the selected word counts, not the first like it: the last of the
    ''' 0x240 bytes' zero words is at 0x23C.</summary>
    <Fact>
    Sub ValueInformationShowsTheByteOffset()
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2()), Viewer As Form = OpenHexViewer(Form, 0)
            Dim Box As RichTextBox = Program.Item(Of RichTextBox)(Viewer, "HexBox")
            ' 0x14 = 20 bytes = 5 words in, which makes it the 6th word.
            Box.Select(Box.Text.IndexOf("000004D2"), 8)
            Assert.Equal("Offset: 0x14", Program.Answer(Sub() Program.Item(Of MenuItem)(Viewer, "ValueInfoItem").PerformClick()))
            ' LastIndexOf picks the final zero word, at 0x240 - 4 = 0x23C.
            Box.Select(Box.Text.LastIndexOf("00000000"), 8)
            Assert.Equal("Offset: 0x23C", Program.Answer(Sub() Program.Item(Of MenuItem)(Viewer, "ValueInfoItem").PerformClick()))
        End Using
    End Sub
End Class
