''' <summary>The Meta Scanner pane (the four list modes, Swap and the list's context menu), run through MainForm
''' on generated maps. Halo 2 scnr metadata at 0x1000: a string reference at +0x20, a bitm reference at +0x40,
''' here also a bare snd! ID at +0x60 and a bitm reference to no tag at +0x70; bitm metadata at 0x1240 with a
''' reflexive (count 1) at +0x44 pointing to its own +0x80.</summary>
Public Class MetaScannerTests
    ''' <summary>
    ''' Tag names exactly as the tree shows them. Open matches nodes by this text.
    ''' </summary>
    Private Const Scnr As String = "scenarios\test\test", Bitm As String = "textures\test\bitmap"

    Private Shared Function Scanned() As Byte()
        ' Adds the snd! ID as a bare word at +0x60, with no class in the word before it (+0x5C).
        Dim Bytes() As Byte = TestMaps.Patch(TestMaps.Halo2(), TestMaps.ScnrAt + &H60, TestMaps.TagId(2))
        ' A bitm class at +0x70 followed by 0x12345678, an ID that matches no tag in the map.
        Return TestMaps.Patch(TestMaps.Patch(Bytes, TestMaps.ScnrAt + &H70, Cls("mtib")), TestMaps.ScnrAt + &H74, &H12345678)
    End Function

    ''' <summary>Four characters as the Int32 their bytes form (a class as stored: "mtib" for bitm).</summary>
    Private Shared Function Cls(ByVal Text As String) As Integer
        ' Each character becomes one byte and the four bytes are read little-endian, so
        ' Cls("mtib") equals the stored bitm class. CByte throws on a character above 255.
        Return BitConverter.ToInt32(Text.Select(Function(C) CByte(AscW(C))).ToArray, 0)
    End Function

    ''' <summary>Starts MainForm on the map, shows the Meta Scanner pane, selects the tag and clicks the mode's radio.</summary>
    Private Shared Function Open(ByVal MapPath As String, ByVal TagName As String, ByVal Mode As String) As MapEditor.MainForm
        Dim Form As MapEditor.MainForm = Program.Start(MapPath)
        ' The pane button is found by its caption, limited to buttons in the navigation bar so
        ' that an identically captioned control elsewhere is not clicked.
        Ui.AllControls(Form).OfType(Of Button).First(Function(B) B.Text = "Meta Scanner" AndAlso B.Parent.GetType.Name = "NavigationBar").PerformClick()
        Dim Tags As TreeView = Program.Item(Of TreeView)(Form, "trwTagViewer")
        Tags.SelectedNode = Tags.Nodes.Cast(Of TreeNode).SelectMany(Function(N) N.Nodes.Cast(Of TreeNode)).First(Function(N) N.Text = TagName)
        ' Clicking the mode's radio fills lstDependency for the selected tag.
        Program.Item(Of RadioButton)(Form, Mode).PerformClick()
        Return Form
    End Function

    Private Shared Function List(ByVal Form As MapEditor.MainForm) As ListView
        Return Program.Item(Of ListView)(Form, "lstDependency")
    End Function

    Private Shared Function Texts(ByVal Form As MapEditor.MainForm) As String()
        Return List(Form).Items.Cast(Of ListViewItem).Select(Function(I) I.Text).ToArray
    End Function

    ''' <summary>Selects and focuses item Index and clicks the list, as a user's click does.</summary>
    Private Shared Sub Pick(ByVal Form As MapEditor.MainForm, ByVal Index As Integer)
        List(Form).Items(Index).Selected = True
        List(Form).Items(Index).Focused = True
        ' OnClick is protected, so it is invoked through reflection, the same way as the
        ' MetaFunctions Click helper.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(List(Form), {EventArgs.Empty})
    End Sub

    Private Shared Function Menu(ByVal Form As MapEditor.MainForm, ByVal Name As String) As String
        Return Program.Answer(Sub() Program.Item(Of MenuItem)(Form, Name).PerformClick())
    End Function

    Private Shared Function Words(ByVal MapPath As String, ByVal Offset As Integer, ByVal Count As Integer) As Integer()
        Dim Bytes() As Byte = File.ReadAllBytes(MapPath)
        ' Count consecutive little-endian Int32 words from Offset, read from the file as it is on
        ' disk.
        Return Enumerable.Range(0, Count).Select(Function(k) BitConverter.ToInt32(Bytes, Offset + 4 * k)).ToArray
    End Function

    ''' <summary>A bitm class as the scnr's last word (+0x23C) has no ID after it and is no reference.</summary>
    <Fact>
    Sub DependencyListsEachTagReference()
        ' The patched last word at +0x23C is the only change from Scanned().
        Using Form As MapEditor.MainForm = Open(TestMaps.WriteBytes(TestMaps.Patch(Scanned(), TestMaps.ScnrAt + &H23C, Cls("mtib"))), Scnr, "radDependency")
            Assert.Equal({"bitm - " & Bitm, "bitm - Unknown Reference"}, Texts(Form))
            ' Each item's Tag is the file offset of the reference's class word: 0x40 and 0x70 into
            ' the scnr.
            Assert.Equal({TestMaps.ScnrAt + &H40, TestMaps.ScnrAt + &H70}, List(Form).Items.Cast(Of ListViewItem).Select(Function(I) CInt(I.Tag)))
            Assert.Equal("Dependency Swapper", Program.Item(Of XPanderControl.XPander)(Form, "xpcMetaScanner").CaptionText)
        End Using
    End Sub

    ''' <summary>The bitm's ID as the scnr's first word has no word before it, so it is outside a tag reference.</summary>
    <Fact>
    Sub LoneIdListsIdsOutsideATagReference()
        Using Form As MapEditor.MainForm = Open(TestMaps.WriteBytes(TestMaps.Patch(Scanned(), TestMaps.ScnrAt, TestMaps.TagId(1))), Scnr, "radLoneID")
            ' The bitm ID at +0x44 stays out of the list because a class precedes it; only the
            ' patched first word and the bare snd! ID at +0x60 are lone.
            Assert.Equal({"bitm - " & Bitm, "snd! - sound\test\beep"}, Texts(Form))
        End Using
    End Sub

    ''' <summary>An ID in the first words has no group code before it; a group code in the last words (one in Halo 2,
    ''' three in Halo 1) has no ID after it in this tag. Halo 2 scnr: 0x1000 to 0x1240; Halo 1 bitm: 0x1200 to 0x1300.</summary>
    <Theory>
    <InlineData(2, TestMaps.ScnrAt, "radLoneID", "bitm - textures\test\bitmap")>
    <InlineData(2, TestMaps.ScnrAt + &H23C, "radDependency", "bitm - textures\test\bitmap")>
    <InlineData(1, &H1208, "radLoneID", "scnr - scenarios\test\test")>
    <InlineData(1, &H12F8, "radDependency", Nothing)>
    Sub WordsAtTheEdgesOfTheMetadataAreScanned(ByVal Version As Integer, ByVal Offset As Integer, ByVal Mode As String, ByVal Listed As String)
        Dim Bytes() As Byte = If(Version = 2, TestMaps.Halo2(), TestMaps.Halo1())
        ' The lone ID cases use the listed tag's index: 1 is the bitm in the version 2 map, 0 is
        ' the scnr in the version 1 map. The dependency cases place a bitm class.
        Dim Value As Integer = If(Mode = "radLoneID", TestMaps.TagId(If(Version = 2, 1, 0)), Cls("mtib"))
        Using Form As MapEditor.MainForm = Open(TestMaps.WriteBytes(TestMaps.Patch(Bytes, Offset, Value)), If(Version = 2, Scnr, Bitm), Mode)
            ' The list must match exactly. The version 2 dependency case lists only the scnr's
            ' original bitm reference, so the class in its last word adds nothing. The version 1
            ' case at +0xF8 lists nothing.
            Assert.Equal(If(Listed Is Nothing, New String() {}, {Listed}), Texts(Form))
        End Using
    End Sub

    <Fact>
    Sub LoneIdButtonIsNotCoveredByTheOtherModes()
        Using Form As MapEditor.MainForm = Open(TestMaps.WriteHalo2(), Scnr, "radLoneID")
            Dim Lone As Rectangle = Program.Item(Of RadioButton)(Form, "radLoneID").Bounds
            For Each Other As String In {"radDependency", "radReflexive", "radScriptReference"}
                ' The other radio's name is the failure message, so a failure says which one
                ' overlaps.
                Assert.False(Lone.IntersectsWith(Program.Item(Of RadioButton)(Form, Other).Bounds), Other)
            Next
        End Using
    End Sub

    <Fact>
    Sub ReflexiveListsCountPointerPairs()
        Using Form As MapEditor.MainForm = Open(TestMaps.WriteHalo2(), Bitm, "radReflexive")
            ' The count word is at +0x44 and the pointer in the next word targets the bitm's own
            ' +0x80.
            Assert.Equal({"Count: 1 Points To: 0x80 At: 0x44 :: Intraflexive"}, Texts(Form))
        End Using
    End Sub

    <Fact>
    Sub StringIndicesListStringReferences()
        Using Form As MapEditor.MainForm = Open(TestMaps.WriteBytes(TestMaps.WithLongScript(TestMaps.Halo2())), Scnr, "radScriptReference")
            ' One line per string reference, in order of offset: +0x20 and +0x30.
            Assert.Equal({"0x20: default", "0x30: " & TestMaps.LongScript}, Texts(Form))
        End Using
    End Sub

    <Fact>
    Sub SwapWritesTheChosenReference()
        Dim MapPath As String = TestMaps.WriteBytes(Scanned())
        Using Form As MapEditor.MainForm = Open(MapPath, Scnr, "radDependency")
            Pick(Form, 0)
            Program.Item(Of ComboBox)(Form, "cmbSwapTag").SelectedItem = "snd!"
            Program.Item(Of ComboBox)(Form, "cmbSwapName").SelectedItem = "sound\test\beep"
            ' Item 0 is the bitm reference at +0x40. Swapping it to the beep sound rewrites both
            ' its class and its ID.
            Assert.Equal("Reference swap complete!", Program.Answer(Sub() Program.Item(Of Button)(Form, "btnSwap").PerformClick()))
            ' The list is refreshed after the swap, and the unknown reference at +0x70 is
            ' untouched.
            Assert.Equal({"snd! - sound\test\beep", "bitm - Unknown Reference"}, Texts(Form))
        End Using
        Assert.Equal({Cls("!dns"), TestMaps.TagId(2)}, Words(MapPath, TestMaps.ScnrAt + &H40, 2))
    End Sub

    <Fact>
    Sub SwapInLoneIdModeWritesOnlyTheId()
        Dim MapPath As String = TestMaps.WriteBytes(Scanned())
        Using Form As MapEditor.MainForm = Open(MapPath, Scnr, "radLoneID")
            Pick(Form, 0)
            Program.Item(Of ComboBox)(Form, "cmbSwapTag").SelectedItem = "bitm"
            Program.Item(Of ComboBox)(Form, "cmbSwapName").SelectedItem = Bitm
            Program.Answer(Sub() Program.Item(Of Button)(Form, "btnSwap").PerformClick())
        End Using
        ' Item 0 in lone ID mode is the bare snd! ID at +0x60. Only that word changes, to the
        ' bitm's ID, and the zero at +0x5C stays.
        Assert.Equal({0, TestMaps.TagId(1)}, Words(MapPath, TestMaps.ScnrAt + &H5C, 2))
    End Sub

    <Fact>
    Sub SwapWritesTheReflexiveCountAndPointer()
        Dim MapPath As String = TestMaps.WriteHalo2()
        Using Form As MapEditor.MainForm = Open(MapPath, Bitm, "radReflexive")
            Pick(Form, 0)
            ' The pointer is shown as a file offset in hex: 0x1240 + 0x80 = 0x12C0.
            Assert.Equal({"1", "12C0"}, {Program.Item(Of ComboBox)(Form, "cmbSwapTag").Text, Program.Item(Of ComboBox)(Form, "cmbSwapName").Text})
            Program.Item(Of ComboBox)(Form, "cmbSwapTag").Text = "3"
            Program.Item(Of ComboBox)(Form, "cmbSwapName").Text = "1290"
            Program.Item(Of Button)(Form, "btnSwap").PerformClick()
            ' After the swap, the At column shows the file offset 0x1284 (0x1240 + 0x44) instead
            ' of the offset inside the tag.
            Assert.Equal("Count: 3 Points To: 0x1290 At: 0x1284", Texts(Form)(0))
        End Using
        ' The count 3 goes into +0x44. The typed 0x1290 is stored with the map magic added, as
        ' Magic2 + 0x1290.
        Assert.Equal({3, TestMaps.Magic2 + &H1290}, Words(MapPath, TestMaps.BitmAt + &H44, 2))
    End Sub

    <Fact>
    Sub SwapWritesTheStringIndexAndLength()
        Dim MapPath As String = TestMaps.WriteHalo2()
        Using Form As MapEditor.MainForm = Open(MapPath, Scnr, "radScriptReference")
            Pick(Form, 0)
            Assert.Equal("default", Program.Item(Of ComboBox)(Form, "cmbSwapName").Text)
            Program.Item(Of ComboBox)(Form, "cmbSwapName").Text = "beep_string"
            Program.Item(Of Button)(Form, "btnSwap").PerformClick()
        End Using
        ' "beep_string" has 11 characters, so the word becomes length 11 in the top byte with
        ' index 2.
        Assert.Equal({(11 << 24) Or 2}, Words(MapPath, TestMaps.ScnrAt + &H20, 1))
    End Sub

    <Fact>
    Sub SwapOfAStringNotInTheTableWritesNothing()
        Dim MapPath As String = TestMaps.WriteHalo2()
        Dim Before() As Byte = File.ReadAllBytes(MapPath)
        Using Form As MapEditor.MainForm = Open(MapPath, Scnr, "radScriptReference")
            Pick(Form, 0)
            Program.Item(Of ComboBox)(Form, "cmbSwapName").Text = "no_such_string"
            Assert.Equal("String not found.", Program.Answer(Sub() Program.Item(Of Button)(Form, "btnSwap").PerformClick()))
        End Using
        ' A name missing from the string table leaves every byte of the map as it was.
        Assert.Equal(Before, File.ReadAllBytes(MapPath))
    End Sub

    <Fact>
    Sub FindSelectsTheReferencedTag()
        Using Form As MapEditor.MainForm = Open(TestMaps.WriteHalo2(), Scnr, "radDependency")
            Pick(Form, 0)
            Menu(Form, "mnuFind")
            Assert.Equal(Bitm, Program.Item(Of TreeView)(Form, "trwTagViewer").SelectedNode.Text)
            ' Find also loads the tag into the tag information box.
            Assert.Equal(Bitm, Program.Item(Of TextBox)(Form, "txtFilename").Text)
        End Using
    End Sub

    <Fact>
    Sub NullOutWritesMinusOneAsTheId()
        Dim MapPath As String = TestMaps.WriteHalo2()
        Using Form As MapEditor.MainForm = Open(MapPath, Scnr, "radDependency")
            Pick(Form, 0)
            Menu(Form, "mnuNull")
            Assert.Equal({"bitm - Nulled Out"}, Texts(Form))
        End Using
        ' Nulling keeps the class word and writes −1 as the ID.
        Assert.Equal({Cls("mtib"), -1}, Words(MapPath, TestMaps.ScnrAt + &H40, 2))
    End Sub

    <Fact>
    Sub NullAllUnreferencedNullsOnlyUnknownReferences()
        Dim MapPath As String = TestMaps.WriteBytes(Scanned())
        Using Form As MapEditor.MainForm = Open(MapPath, Scnr, "radDependency")
            Assert.Equal("Complete.", Menu(Form, "mnuNullAll"))
        End Using
        Assert.Equal({Cls("mtib"), TestMaps.TagId(1)}, Words(MapPath, TestMaps.ScnrAt + &H40, 2))
        ' Only the reference whose ID matches no tag is nulled; the valid bitm reference at +0x40
        ' keeps its ID.
        Assert.Equal({Cls("mtib"), -1}, Words(MapPath, TestMaps.ScnrAt + &H70, 2))
    End Sub

    <Fact>
    Sub DeFuckZeroesCountsOfReflexivesShownAsFfff()
        ' Halo 1 bitm metadata at 0x1200; a reflexive at +0x10 to the scnr before it shows as 0xFFFF…FA00.
        Dim MapPath As String = TestMaps.WriteBytes(TestMaps.Patch(TestMaps.Patch(TestMaps.Halo1(), &H1210, 1), &H1214, TestMaps.Magic1 + &HC00))
        Using Form As MapEditor.MainForm = Open(MapPath, Bitm, "radReflexive")
            ' The pointer targets 0xC00, below the bitm's 0x1200, so its offset in the tag is
            ' −0x600, shown sign-extended to 64 bits as 0xFFFFFFFFFFFFFA00.
            Assert.Equal({"Count: 1 Points To: 0xFFFFFFFFFFFFFA00 At: 0x10", "Count: 1 Points To: 0x80 At: 0x44"}, Texts(Form))
            Assert.Equal("Complete.", Menu(Form, "mnuDefuck"))
        End Using
        ' mnuDefuck zeroes only the count of that reflexive. The in-tag reflexive at 0x1244 keeps
        ' its count of 1.
        Assert.Equal({0, 1}, {Words(MapPath, &H1210, 1)(0), Words(MapPath, &H1244, 1)(0)})
    End Sub

    <Fact>
    Sub AdvancedReflexiveDataNamesTheTagTheTargetLiesIn()
        Using Form As MapEditor.MainForm = Open(TestMaps.WriteHalo2(), Bitm, "radReflexive")
            Pick(Form, 0)
            ' The target is reported as the tag containing it plus the offset inside that tag.
            Assert.Equal("Tag: bitm -- " & Bitm & vbCrLf & "Offset: 0x80", Menu(Form, "mnuAdvReflexive"))
        End Using
    End Sub

    <Fact>
    Sub InverseDependencyModeListsTheTagsReferencingTheSelectedOne()
        Using Form As MapEditor.MainForm = Open(TestMaps.WriteHalo2(), Bitm, "radDependency")
            ' The bitm references no tag, so the normal dependency list is empty.
            Assert.Empty(Texts(Form))
            Menu(Form, "mnuInvsDepMode")
            Assert.Equal({"scnr - " & Scnr}, Texts(Form))
            ' In inverse mode the listed items are referencing tags, not references, and Swap is
            ' disabled.
            Assert.False(Program.Item(Of Button)(Form, "btnSwap").Enabled)
            ' The menu item toggles, so a second click returns to the normal list.
            Menu(Form, "mnuInvsDepMode")
            Assert.Empty(Texts(Form))
        End Using
    End Sub
End Class
