''' <summary>The tool windows MainForm opens (Tools menu, Meta Editor), each on a generated Halo 2 map.</summary>
Public Class FormsTests
    ''' <summary>A template for the scnr tag: a float at +0x10 and an integer at +0x14.</summary>
    Private Const Scenario As String = "<scnr name=""Scenario"" size=""0x240""><value type=""float"" name=""Scale"" offset=""0x10""/>" &
                                       "<value type=""integer"" name=""Count"" offset=""0x14""/></scnr>"

    ''' <summary>Writes each (path under StartupPath, text) pair, runs Body, then removes the files and the folders it made.</summary>
    Private Shared Sub WithFiles(ByVal Body As Action, ByVal ParamArray Files() As String)
        ' Made records each folder this helper creates and each file it writes, in creation order,
        ' so the cleanup removes exactly those and leaves folders that already existed in place.
        Dim Made As New List(Of String)
        For i As Integer = 0 To Files.Length - 1 Step 2
            ' Files alternates path and text, so i steps by 2 and Files(i + 1) is the text. The
            ' path is split on backslashes and rebuilt under StartupPath, so "Tag
            ' Templates\scnr.xml" lands in that subfolder of the program's folder.
            Dim Target As String = Path.Combine({Application.StartupPath}.Concat(Files(i).Split("\"c)).ToArray)
            ' A folder is recorded only when it is missing. With "Plugins\scnr.xml" then
            ' "Plugins\bitm.xml", Plugins is recorded once, on the first pair, because the second
            ' pair finds it already there.
            If Not Directory.Exists(Path.GetDirectoryName(Target)) Then Made.Add(Directory.CreateDirectory(Path.GetDirectoryName(Target)).FullName)
            File.WriteAllText(Target, Files(i + 1))
            Made.Add(Target)
        Next
        Try
            ' Body runs inside Try so the written templates and plugins are removed even when one
            ' of its assertions fails.
            Body()
        Finally
            ' Reversing puts every file ahead of the folder that was made for it. For [Plugins,
            ' scnr.xml, bitm.xml] the order becomes bitm.xml, scnr.xml, Plugins.
            Made.Reverse()
            For Each Item As String In Made
                ' Any item that is not an existing file is treated as a folder. The True removes
                ' whatever else is still inside it.
                If File.Exists(Item) Then File.Delete(Item) Else Directory.Delete(Item, True)
            Next
        End Try
    End Sub

    Private Shared Sub SelectTag(ByVal Main As MapEditor.MainForm, ByVal Index As Integer)
        Dim Tree As TreeView = Program.Item(Of TreeView)(Main, "trwTagViewer")
        ' Tag nodes sit one level below the type nodes, and each carries its tag index in Tag.
        ' Single fails the test if no node or more than one node has that index.
        Tree.SelectedNode = Tree.Nodes.Cast(Of TreeNode).SelectMany(Function(N) N.Nodes.Cast(Of TreeNode)).Single(Function(N) CInt(N.Tag) = Index)
        ' Lets pending window messages be processed, so whatever the selection changed is in place
        ' before the caller inspects the form.
        Application.DoEvents()
    End Sub

    Private Shared Sub Click(ByVal Owner As Object, ByVal Name As String)
        ' The item is looked up as Object, so one helper serves both menu items and buttons;
        ' PerformClick is resolved at run time on whichever is found.
        Program.Item(Of Object)(Owner, Name).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The text box of the template's Item-th field.</summary>
    Private Shared Function Field(ByVal View As Control, ByVal Item As Integer) As TextBox
        ' Boxes are matched on their Tag as an integer. Item 0 is the Scenario template's Scale
        ' float at 0x10, and Item 1 is its Count integer at 0x14.
        Return Ui.AllControls(View).OfType(Of TextBox).Single(Function(Box) CInt(Box.Tag) = Item)
    End Function

    Private Shared Function Shown(Of T As Form)() As T
        ' Gives Nothing when no visible window of type T is open, which the missing-template test
        ' asserts; two visible windows would make SingleOrDefault throw.
        Return Application.OpenForms.OfType(Of T).SingleOrDefault(Function(F) F.Visible)
    End Function

    ''' <summary>An edited integer and a newly chosen string id are saved; the string id keeps its length (length << 24 | index).</summary>
    <Fact>
    Sub TagEditorSavesAnEditedValueIntoTheMap()
        ' The path is kept outside the lambda so the map file can be read back after MainForm is
        ' disposed.
        Dim MapPath As String = TestMaps.WriteHalo2()
        WithFiles(Sub()
                      Using Main As MapEditor.MainForm = Program.Start(MapPath)
                          SelectTag(Main, 0)
                          Click(Main, "mnuBlueGuerilla")
                          Using Editor As MapEditor.TagEditor = Shown(Of MapEditor.TagEditor)()
                              Assert.Equal(TestMaps.ScnrInteger, CInt(Field(Editor, 1).Text))
                              Field(Editor, 1).Text = "4321"
                              ' The reference combo is given Scripts(2)'s text, and the final
                              ' assertion rebuilds the stored value from that same string.
                              Program.Item(Of ComboBox)(Ui.AllControls(Editor).OfType(Of blueGuerilla.VisualReference).Single, "cmbReference").Text = TestMaps.Scripts(2)
                              Click(Editor, "SaveButton")
                          End Using
                      End Using
                  End Sub, "Tag Templates\scnr.xml", Scenario.Replace("</scnr>", "<value type=""stringref"" name=""Name"" offset=""0x20""/></scnr>"))
        ' These reads come after both Using blocks end, so they check the bytes saved to disk
        ' rather than the form's state.
        Assert.Equal(4321, BitConverter.ToInt32(File.ReadAllBytes(MapPath), TestMaps.ScnrAt + &H14))
        ' The string id packs length above index. An 11-character string at index 2 would be (11
        ' << 24) Or 2 = &H0B000002.
        Assert.Equal((TestMaps.Scripts(2).Length << 24) Or 2, BitConverter.ToInt32(File.ReadAllBytes(MapPath), TestMaps.ScnrAt + &H20))
    End Sub

    ''' <summary>Pointers in an sbsp count from its BSP's magic: the collision block's vertex count shows; its child
    ''' block with no entries (the zero count at the entry's start) shows disabled, with no blocks.</summary>
    <Fact>
    Sub TagEditorReadsSbspPointersWithTheBspMagic()
        WithFiles(Sub()
                      ' Index 1 is read with the sbsp template written below, so in the map built
                      ' WithBsp it is the BSP's tag.
                      Using Main As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2(WithBsp:=True))
                          SelectTag(Main, 1)
                          ' A Nothing answer means opening the editor raised no message, unlike
                          ' the missing-template case.
                          Assert.Null(Program.Answer(Sub() Click(Main, "mnuBlueGuerilla")))
                          Using Editor As MapEditor.TagEditor = Shown(Of MapEditor.TagEditor)()
                              ' Vertices sits at 56 inside the Collision block at 36. It equals
                              ' the vertex array's length only when the block's pointer is
                              ' resolved with the BSP's magic.
                              Assert.Equal(TestMaps.Vertices.Length, CInt(Field(Editor, 1).Text))
                              ' Last is taken to be the nested Empty block, the inner one of the
                              ' two structs the template declares.
                              Dim Empty As Control = Ui.AllControls(Editor).OfType(Of blueGuerilla.VisualReflexive).Last
                              Assert.False(Program.Item(Of Panel)(Empty, "pnlMain").Enabled)
                              Assert.Equal(0, Program.Item(Of ComboBox)(Empty, "cmbBlock").Items.Count)
                          End Using
                      End Using
                  End Sub, "Tag Templates\sbsp.xml", "<sbsp name=""Structure BSP"" size=""0x100""><struct name=""Collision"" offset=""36"" size=""64"">" &
                                                      "<struct name=""Empty"" offset=""0"" size=""8""><value type=""integer"" name=""Value"" offset=""0""/></struct>" &
                                                      "<value type=""integer"" name=""Vertices"" offset=""56""/></struct></sbsp>")
    End Sub

    <Fact>
    Sub TagEditorNeedsATemplateForTheTagClass()
        Using Main As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
            SelectTag(Main, 0)
            ' With no Tag Templates file written, the click answers with this text instead of
            ' opening an editor.
            Assert.Equal("No template exists for a tag of this type.", Program.Answer(Sub() Click(Main, "mnuBlueGuerilla")))
            Assert.Null(Shown(Of MapEditor.TagEditor)())
        End Using
    End Sub

    <Fact>
    Sub XmlPluginShowsTheSelectedTagAndSavesIt()
        Dim MapPath As String = TestMaps.WriteHalo2()
        WithFiles(Sub()
                      Using Main As MapEditor.MainForm = Program.Start(MapPath)
                          ' The Meta Editor pane is opened, as its button in the right-hand bar does.
                          Program.Item(Of TD.Eyefinder.NavigationBar)(Main, "navRight").SelectedPane = Program.Item(Of TD.Eyefinder.NavigationPane)(Main, "panTagEditor")
                          SelectTag(Main, 0)
                          ' The plugin is hosted inside xpcUseless. Single fails if selecting the
                          ' tag added no plugin, or added one beside another.
                          Dim Plugin As Xml_Library.XMLGUI = Program.Item(Of Control)(Main, "xpcUseless").Controls.OfType(Of Xml_Library.XMLGUI).Single
                          Assert.True(Plugin.Visible)
                          ' Field 0 is the template's Scale float at 0x10.
                          Assert.Equal(TestMaps.ScnrFloat, CSng(Field(Plugin, 0).Text))
                          Field(Plugin, 0).Text = "-3.75"
                          Click(Plugin, "SaveButton")
                      End Using
                  End Sub, "Plugins\scnr.xml", Scenario)
        ' -3.75 is exact in binary, so the Single read back can be compared for equality.
        Assert.Equal(-3.75F, BitConverter.ToSingle(File.ReadAllBytes(MapPath), TestMaps.ScnrAt + &H10))
    End Sub

    ''' <summary>The scnr plugin is shown first; selecting the bitm, whose plugin file is no template, leaves none.</summary>
    <Fact>
    Sub XmlPluginThatIsNoTemplateIsDropped()
        WithFiles(Sub()
                      Using Main As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
                          Dim Expander As Control = Program.Item(Of Control)(Main, "xpcUseless")
                          SelectTag(Main, 0)
                          ' The scnr plugin parses as a template, so one plugin control is shown.
                          Assert.Single(Expander.Controls.OfType(Of Xml_Library.XMLGUI))
                          SelectTag(Main, 1)
                          ' Selecting the bitm removes the previous plugin, and its non-XML file
                          ' adds none.
                          Assert.Empty(Expander.Controls.OfType(Of Xml_Library.XMLGUI))
                      End Using
                  End Sub, "Plugins\scnr.xml", Scenario, "Plugins\bitm.xml", "not xml at all")
    End Sub

    ''' <summary>Scripts(1) "default" at 0x801 is rewritten at its own length: NUL-padded, or cut.</summary>
    <Theory>
    <InlineData("dflt", "dflt" & vbNullChar & vbNullChar & vbNullChar)>
    <InlineData("abcdefghij", "abcdefg")>
    Sub ScriptStringEditorRewritesAStringInPlace(ByVal NewText As String, ByVal Written As String)
        Dim MapPath As String = TestMaps.WriteHalo2()
        Using Main As MapEditor.MainForm = Program.Start(MapPath)
            Click(Main, "mnuSSE")
            Using Editor As MapEditor.MapInfoForm = Shown(Of MapEditor.MapInfoForm)()
                Dim List As ListView = Program.Item(Of ListView)(Editor, "StringList"), Box As TextBox = Program.Item(Of TextBox)(Editor, "StringTextBox")
                ' Row 1 is "default", the string the summary places at 0x801.
                List.Items(1).Selected = True
                Application.DoEvents()
                ' MaxLength equals the current string's length, 7 for "default", so the box cannot
                ' take more than the slot holds.
                Assert.Equal({TestMaps.Scripts(1), CStr(TestMaps.Scripts(1).Length)}, {Box.Text, CStr(Box.MaxLength)})
                Box.Text = NewText
                Click(Editor, "WriteButton")
                ' The list's third column and Map.Scripts hold the text without its NUL padding,
                ' while the file keeps the padding.
                Assert.Equal(Written.TrimEnd(vbNullChar), List.Items(1).SubItems(2).Text)
                Assert.Equal(Written.TrimEnd(vbNullChar), Main.Map.Scripts(1))
            End Using
        End Using
        ' The 8 bytes cover the 7-byte slot and its NUL terminator, and the following bytes cover
        ' Scripts(2). This shows the next string stayed where it was.
        Dim Stored As String = System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(MapPath), &H801, 8 + TestMaps.Scripts(2).Length)
        ' For "abcdefghij" the slot holds "abcdefg", then the terminator, then Scripts(2)
        ' unchanged.
        Assert.Equal(Written & vbNullChar & TestMaps.Scripts(2), Stored)
    End Sub

    <Fact>
    Sub MapBrowserListsTheTagsAndShowsTheSelectedOne()
        Using Main As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
            Click(Main, "mnuVE")
            Using Browser As MapEditor.StatusPanel = Shown(Of MapEditor.StatusPanel)()
                Dim Tree As TreeView = Program.Item(Of TreeView)(Browser, "TagTree")
                ' Top-level nodes are the tag types with their names, and each holds exactly one
                ' tag node.
                Assert.Equal({"[scnr] Scenario", "[bitm] Bitmap Texture", "[snd!] Sound"}, Tree.Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
                Assert.Equal({"scenarios\test\test", "textures\test\bitmap", "sound\test\beep"}, Tree.Nodes.Cast(Of TreeNode).Select(Function(N) N.Nodes.Cast(Of TreeNode).Single.Text))
                Tree.SelectedNode = Tree.Nodes(1).Nodes(0)
                ' The bitm's meta follows the scnr's 0x240 bytes, so its offset is ScnrAt + 0x240
                ' and its size is 256.
                Assert.Equal("Meta Offset: 0x" & Hex(TestMaps.ScnrAt + &H240) & vbCrLf & "Meta Size: 256" & vbCrLf & "ID: 0x" & Hex(TestMaps.TagId(1)), Program.Item(Of Label)(Browser, "DetailsLabel").Text)
            End Using
        End Using
    End Sub

    ''' <summary>Xapien is modal: a timer reads it and closes it while MainForm waits hidden.</summary>
    <Fact>
    Sub XapienOpensOnTheMapAndMainFormComesBack()
        Using Main As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2(WithBsp:=True))
            Dim Title As String = Main.Text, MainVisible As Boolean = True, Vertices As Integer = -1
            ' The Click below does not return while Xapien is open, so the checks run from this
            ' timer's ticks inside that wait.
            Using Closer As New Timer With {.Interval = 50}
                AddHandler Closer.Tick, Sub()
                                            Dim View As Xapien.Xapien = Shown(Of Xapien.Xapien)()
                                            ' Ticks that come before Xapien is shown do nothing.
                                            If View Is Nothing Then Return
                                            ' Stopped first so no later tick touches the closing
                                            ' window.
                                            Closer.Stop()
                                            ' MainForm's visibility is captured while Xapien is
                                            ' open, to show it is hidden then; 430 shows it is
                                            ' back afterwards.
                                            MainVisible = Main.Visible
                                            Vertices = View.StructureBsp(0).CollisionVertexCount
                                            View.Close()
                                        End Sub
                Closer.Start()
                Click(Main, "mnuXapien")
            End Using
            Assert.False(MainVisible)
            Assert.Equal(TestMaps.Vertices.Length, Vertices)
            Assert.True(Main.Visible)
            Assert.Equal(Title, Main.Text)
        End Using
    End Sub

    ''' <summary>
    ''' a (scenario) names d and the map's own bitmap; b (globals) names d again; d names e; c (soul) names
    ''' nothing. a and b write d's path with a doubled backslash, which the list holds single, and once.
    ''' The list starts with an empty slot and ends with a spare one.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Sub RebuildCollectsTheReferencedPaths(ByVal Diagnostic As Boolean)
        Dim Dir As String = Directory.CreateDirectory(Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"))).FullName
        Dim Meta As Func(Of String, String) = Function(Name) Path.Combine(Dir, Name & ".meta")
        ' d's path is written with a doubled backslash. The list must hold it as Dir & "\d.meta",
        ' the same as Meta("d").
        Dim Doubled As String = Dir & "\\d.meta"
        Dim Rows As New Dictionary(Of String, String) From {
            {"a", "Interflexive|64|x|bitm|" & Doubled & "|textures\new\d" & vbCrLf & "TagReference|68|textures\test\bitmap|bitm|" & Meta("x")},
            {"b", "TagReference|0|textures\new\d|bitm|" & Doubled}, {"c", ""}, {"d", "TagReference|0|textures\new\e|bitm|" & Meta("e")}, {"e", ""}}
        For Each Row As KeyValuePair(Of String, String) In Rows
            File.WriteAllText(Meta(Row.Key), "")
            ' Every .meta is empty and only its .data report has content. Filename gives tags\a,
            ' tags\b and so on, which the dialog's labels show.
            File.WriteAllText(Meta(Row.Key) & ".data", "Filename|tags\" & Row.Key & vbCrLf & "TagType|x" & vbCrLf & Row.Value & vbCrLf)
        Next
        Dim Labels() As String = Nothing, Listed() As String = Nothing
        Using Main As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
            Using Driver As New Timer With {.Interval = 50}
                AddHandler Driver.Tick, Sub()
                                            ' Each tick looks for both windows. The RebuildDialog
                                            ' is filled in first, and the ListForm is read and
                                            ' closed if it later appears.
                                            Dim Dialog As MapEditor.RebuildDialog = Shown(Of MapEditor.RebuildDialog)(), List As MapEditor.ListForm = Shown(Of MapEditor.ListForm)()
                                            If List IsNot Nothing Then
                                                Listed = Program.Item(Of TreeView)(List, "ListTree").Nodes.Cast(Of TreeNode).Select(Function(N) N.Text).ToArray
                                                List.Close()
                                            ElseIf Dialog IsNot Nothing AndAlso Labels Is Nothing Then
                                                ' Stopped while the nested Open dialogs are
                                                ' answered, so no tick runs in the middle of them.
                                                Driver.Stop()
                                                ' Each path label is clicked (its Click opens the Open dialog) and shows the first line's name.
                                                Labels = {"lblScenario", "lblGlobals", "lblSoul"}.Select(Function(Name, i)
                                                                                                            Dim Label As Label = Program.Item(Of Label)(Dialog, Name)
                                                                                                            ' "abc"(i) picks a, b or c by position, so the
                                                                                                            ' scenario, globals and soul labels are given
                                                                                                            ' Meta("a"), Meta("b") and Meta("c").
                                                                                                            Program.Answer(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Label, {EventArgs.Empty}), Meta("abc"(i)))
                                                                                                            Return Label.Text
                                                                                                        End Function).ToArray
                                                Program.Item(Of ComboBox)(Dialog, "cmbFormat").SelectedIndex = 0
                                                Program.Item(Of CheckBox)(Dialog, "chkDiagnosticMode").Checked = Diagnostic
                                                Click(Dialog, "btnStart")
                                                ' Restarted so that a ListForm shown after Start is
                                                ' caught and closed.
                                                Driver.Start()
                                            End If
                                        End Sub
                Driver.Start()
                Click(Main, "mnuRebuildMap")
            End Using
        End Using
        Assert.Equal({"tags\a", "tags\b", "tags\c"}, Labels)
        ' In diagnostic mode the list is an empty slot, d once, e, then a spare slot. Otherwise no
        ' list is shown and Listed stays Nothing.
        Assert.Equal(If(Diagnostic, {"", Dir & "\d.meta", Meta("e"), ""}, Nothing), Listed)
    End Sub

    ''' <summary>A meta file picked without its .data report beside it is refused with a message; label and path stay.</summary>
    <Theory>
    <InlineData("lblScenario", "_scenarioPath")>
    <InlineData("lblGlobals", "_globalsPath")>
    <InlineData("lblSoul", "_soulPath")>
    Sub RebuildDialogRefusesAMetaWithoutItsReport(ByVal Name As String, ByVal Field As String)
        ' The lone .meta gets a folder of its own, so no .data report can sit beside it.
        Dim Lone As String = Path.Combine(Directory.CreateDirectory(Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"))).FullName, "lone.meta")
        File.WriteAllText(Lone, "")
        Using Dialog As New MapEditor.RebuildDialog
            Dialog.Show()
            Dim Label As Label = Program.Item(Of Label)(Dialog, Name), Before As String = Label.Text
            ' The label's click opens the Open dialog, which is answered with Lone; the message
            ' the dialog raises is returned.
            Dim Message As String = Program.Answer(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Label, {EventArgs.Empty}), Lone)
            Assert.StartsWith("No report (" & Lone, Message)
            ' The private path field is read by name and must still be Nothing, so the refused
            ' file was not stored.
            Assert.Equal({Before, Nothing}, {Label.Text, Program.Item(Of String)(Dialog, Field)})
        End Using
    End Sub
End Class
