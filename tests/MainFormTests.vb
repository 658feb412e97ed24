''' <summary>MainForm's step-2 jobs (start, open, view, browse, edit tag entries, recent files, close),
''' driven through its menus and tree as a user does (Program.vb).</summary>
Public Class MainFormTests
    ''' <summary>
    ''' These tool menus must be visible only when a Halo 2 map (version 8) is open.
    ''' </summary>
    Private Shared ReadOnly Halo2Tools() As String = {"mnuCompiler", "mnuBlueGuerilla", "mnuBetaStuff", "mnuMicrosoft", "mnuDebug"}

    Private Shared Function Tree(ByVal Form As MapEditor.MainForm) As TreeView
        Return Item(Of TreeView)(Form, "trwTagViewer")
    End Function

    Private Shared Function Texts(ByVal Nodes As TreeNodeCollection) As String()
        Return Nodes.Cast(Of TreeNode).Select(Function(N) N.Text).ToArray
    End Function

    Private Shared Sub Click(ByVal Form As MapEditor.MainForm, ByVal Name As String)
        Item(Of MenuItem)(Form, Name).PerformClick()
        ' DoEvents lets the work that the click queued finish before the test inspects the form.
        Application.DoEvents()
    End Sub

    Private Shared Sub SelectTag(ByVal Form As MapEditor.MainForm, ByVal Index As Integer)
        ' A tag is selected by selecting its own tree node, as a user's click would.
        Tree(Form).SelectedNode = Form.Map.Tags(Index).Node
        Application.DoEvents()
    End Sub

    Private Shared Function LibraryPane(ByVal Form As MapEditor.MainForm) As TD.Eyefinder.NavigationPane
        ' The pane is found by its caption, so renaming the pane breaks this lookup.
        Return Item(Of TD.Eyefinder.NavigationBar)(Form, "navRight").Controls.OfType(Of TD.Eyefinder.NavigationPane).Single(Function(P) P.Text = "Test Library")
    End Function

    <Fact>
    Sub StartsWithTheLibraryPane()
        Using Form As MapEditor.MainForm = Program.Start()
            Assert.True(Form.Visible)
            Assert.Equal("Test_Library.DefaultControl", LibraryPane(Form).Controls.Cast(Of Control).Single.GetType.FullName)
            Assert.Empty(Tree(Form).Nodes)
        End Using
    End Sub

    ''' <summary>The program reads its argument from Environment.GetCommandLineArgs, which a test host cannot
    ''' set: MapEditor.exe runs with MapPath as a child process on the test's display. Returns whether a window
    ''' titled Title shows (xwininfo) within 60 s while the child runs; its message boxes (titled "Functions",
    ''' the parser's) are answered with Return (xdotool) on the way.</summary>
    Private Shared Function ChildShows(ByVal MapPath As String, ByVal Title As String) As Boolean
        ' The map path is quoted so spaces survive. MONO_IOMAP=all makes Mono resolve paths
        ' without regard to case and accept backslashes.
        Dim Start As New ProcessStartInfo("mono", "MapEditor.exe """ & MapPath & """") With {.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False}
        Start.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim Child As Process = Process.Start(Start)
        Try
            Dim Windows As String = ""
            Dim Until As Date = Now.AddSeconds(60)
            ' Every 500 ms, Return is sent to any window titled exactly "Functions" and the window
            ' tree is listed. The loop ends when the title appears, 60 s pass, or the child exits.
            Do Until Windows.Contains("""" & Title & """") OrElse Now > Until OrElse Child.HasExited
                Threading.Thread.Sleep(500)
                Process.Start(New ProcessStartInfo("xdotool", "search --name ^Functions$ key --window %1 Return") With {.UseShellExecute = False}).WaitForExit()
                Dim Info As Process = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Windows = Info.StandardOutput.ReadToEnd
                Info.WaitForExit()
            Loop
            ' After one more second, the child must still be running. A window that shows and then
            ' crashes therefore fails the check.
            Threading.Thread.Sleep(1000)
            Return Windows.Contains("""" & Title & """") AndAlso Not Child.HasExited
        Finally
            ' The child is always killed and waited for, so no process outlives the test.
            If Not Child.HasExited Then Child.Kill()
            Child.WaitForExit()
        End Try
    End Function

    <Fact>
    Sub OpensTheMapGivenOnTheCommandLine()
        Dim MapPath As String = TestMaps.WriteHalo2()
        ' The recent-files list is written next to the executable, with the opened map on its
        ' first line.
        Dim Recent As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ADI_619259.recent")
        Try
            Assert.True(ChildShows(MapPath, "ADI: Unknown: testmap"))
            Assert.Equal(MapPath, File.ReadLines(Recent).First)
        Finally
            ' The recent-files list is deleted even on failure, so later tests start without it.
            File.Delete(Recent)
        End Try
    End Sub

    ''' <summary>Load's message is the only report; the window is left as Close leaves it, on both paths.</summary>
    <Fact>
    Sub AFileThatIsNotAMapLeavesTheWindowEmpty()
        Dim NotAMap As String = TestMaps.WriteBytes(Text.Encoding.ASCII.GetBytes("not a map"))
        ' A file that is not a map must leave the child's window titled plain "ADI".
        Assert.True(ChildShows(NotAMap, "ADI"))
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
            ' Answer clicks File Open, answers the dialog with NotAMap and returns the message
            ' that was shown.
            Assert.Equal("Invalid map.", Program.Answer(Sub() Item(Of MenuItem)(Form, "mnuFileOpen").PerformClick(), NotAMap))
            Assert.Empty(Tree(Form).Nodes)
            Assert.Equal("ADI", Form.Text)
        End Using
    End Sub

    <Theory>
    <InlineData(8)>
    <InlineData(7)>
    <InlineData(5)>
    Sub FileOpenLoadsEachFormat(ByVal Version As Short)
        Using Form As MapEditor.MainForm = Program.Start(If(Version = 8, TestMaps.WriteHalo2(), TestMaps.WriteHalo1(Version)))
            Assert.Equal("ADI: Unknown: testmap", Form.Text)
            ' Type groups are listed alphabetically, each with its item count.
            Assert.Equal({"[bitm] Bitmap Texture (1 Item)", "[scnr] Scenario (1 Item)", "[snd!] Sound (1 Item)"}, Texts(Tree(Form).Nodes))
            ' The metadata offset reads 0x1000 for Halo 2 and 0xC00 for Halo 1.
            Assert.Equal({"Map Name - testmap", "Tag Count - 3", "Tag Index Offset - 0xA00", "Metadata Offset - 0x" & If(Version = 8, "1000", "C00")},
                         {"lblMN", "lblTC", "lblIO", "lblMDO"}.Select(Function(Name) Item(Of Label)(Form, Name).Text))
            Assert.True(Item(Of MenuItem)(Form, "mnuTools").Visible)
            ' Each Halo 2 tool is visible exactly when the version is 8.
            Assert.All(Halo2Tools, Sub(Name) Assert.Equal(Version = 8, Item(Of MenuItem)(Form, Name).Visible))
        End Using
    End Sub

    <Fact>
    Sub ViewMenuRegroupsTheTree()
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
            Click(Form, "mnuSbFolders")
            ' Folder view groups tags by the first path segment, in sorted order. Nodes(1) is
            ' sound, its child is test, and the leaf is the last segment with the tag type as its
            ' extension.
            Assert.Equal({"scenarios", "sound", "textures"}, Texts(Tree(Form).Nodes))
            Assert.Equal({"beep.snd!"}, Texts(Tree(Form).Nodes(1).Nodes(0).Nodes))
            Click(Form, "mnuSbTagType")
            Assert.Equal({"[bitm] Bitmap Texture (1 Item)", "[scnr] Scenario (1 Item)", "[snd!] Sound (1 Item)"}, Texts(Tree(Form).Nodes))
            ' After this click, the type groups follow index order again: scnr, bitm, snd!.
            Click(Form, "mnuAlphabetize")
            Assert.Equal({"[scnr] Scenario (1 Item)", "[bitm] Bitmap Texture (1 Item)", "[snd!] Sound (1 Item)"}, Texts(Tree(Form).Nodes))
        End Using
    End Sub

    <Fact>
    Sub SelectingATagShowsItsInformation()
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2(WithModel:=True))
            ' The dependency view is chosen first, so lstDependency is filled when the tag is
            ' selected.
            Item(Of RadioButton)(Form, "radDependency").PerformClick()
            SelectTag(Form, 0)
            ' Tag 0 shows its metadata offset in hex (1000), its size in decimal (576, which is
            ' 0x240) and its id in hex.
            Assert.Equal({"scenarios\test\test", "scnr", "1000", "576", Hex(TestMaps.TagId(0))},
                         {"txtFilename", "cmbInfoTagType", "txtMO", "txtMS", "txtTI"}.Select(Function(Name) Item(Of Control)(Form, Name).Text))
            Assert.Equal({"bitm - textures\test\bitmap"}, Item(Of ListView)(Form, "lstDependency").Items.Cast(Of ListViewItem).Select(Function(I) I.Text))
            Assert.True(LibraryPane(Form).Enabled)
            ' In the model map, tag 2 is a mode tag, and the Test Library pane is disabled for it.
            SelectTag(Form, 2)
            Assert.Equal("mode", Item(Of ComboBox)(Form, "cmbInfoTagType").Text)
            Assert.False(LibraryPane(Form).Enabled)
        End Using
    End Sub

    <Fact>
    Sub SavesTagInformationAndRenamesInTheTree()
        Dim MapPath As String = TestMaps.WriteHalo2()
        Using Form As MapEditor.MainForm = Program.Start(MapPath)
            SelectTag(Form, 0)
            Item(Of TextBox)(Form, "txtFilename").Text = "scenarios\test\tess"
            Item(Of TextBox)(Form, "txtMS").Text = "560"
            Item(Of Button)(Form, "btnSaveTagInfo").PerformClick()
            ' Tag 0's MetaSize sits 12 bytes into the index, and the saved 560 must already be in
            ' the file.
            Assert.Equal(560, BitConverter.ToInt32(File.ReadAllBytes(MapPath), Form.Map.TagsStart + 12))
            ' The label edit renames the selected tag; a shorter name is padded with NULs.
            SelectTag(Form, 2)
            Form.Map.Tags(2).Node.BeginEdit()
            Tree(Form).Controls.OfType(Of TextBox).Single.Text = "snd"
            Form.Map.Tags(2).Node.EndEdit(False)
            ' Reopening the map makes the assertions below read back what was written to disk.
            Program.Open(Form, MapPath)
            Assert.Equal({"scenarios\test\tess", "textures\test\bitmap", "snd"}, Form.Map.Tags.Select(Function(T) T.Filename))
            Assert.Equal(560, Form.Map.Tags(0).MetaSize)
            Assert.Contains("snd", Texts(Tree(Form).Nodes(2).Nodes))
        End Using
    End Sub

    <Fact>
    Sub RecentFilesListBothMapsAndReopen()
        Dim First As String = TestMaps.WriteHalo2(), Second As String = TestMaps.WriteHalo1()
        Using Form As MapEditor.MainForm = Program.Start(First)
            Program.Open(Form, Second)
            Dim Menu As MenuItem = Item(Of MenuItem)(Form, "mnuFile")
            ' Recent files are the menu items between the first two separators of the File menu.
            Dim Listed As Func(Of String()) = Function() Menu.MenuItems.Cast(Of MenuItem).SkipWhile(Function(M) M.Text <> "-").Skip(1).TakeWhile(Function(M) M.Text <> "-").Select(Function(M) M.Text).ToArray
            ' The map opened most recently comes first.
            Assert.Equal({Second, First}, Listed().Take(2))
            Menu.MenuItems.Cast(Of MenuItem).First(Function(M) M.Text = First).PerformClick()
            Application.DoEvents()
            Assert.Equal(First, Form.Map.MapFile)
            Assert.Equal(HaloMapStruct.HaloFormat.Halo2, Form.Map.Format)
            ' Reopening First moves it back to the top of the list.
            Assert.Equal({First, Second}, Listed().Take(2))
            ' A listed map that no longer loads shows why and leaves the window as Close does.
            File.WriteAllBytes(Second, TestMaps.Patch(TestMaps.Halo2(), &H164, &H7FFFFFFF))
            Assert.Equal("Invalid map.", Program.Answer(Sub() Menu.MenuItems.Cast(Of MenuItem).First(Function(M) M.Text = Second).PerformClick()))
            Assert.Empty(Tree(Form).Nodes)
            Assert.Equal("ADI", Form.Text)
        End Using
    End Sub

    <Fact>
    Sub CloseClearsTheMapAndExitClosesTheWindow()
        Using Form As MapEditor.MainForm = Program.Start(TestMaps.WriteHalo2())
            Click(Form, "mnuFileClose")
            Assert.Empty(Tree(Form).Nodes)
            Assert.Equal("ADI", Form.Text)
            ' Close clears MapFile as well as the tree and the title.
            Assert.Equal("", Form.Map.MapFile)
            Click(Form, "mnuFileExit")
            ' Exit disposes the form, which Using then disposes again.
            Assert.True(Form.IsDisposed)
        End Using
    End Sub
End Class
