' Edits a loaded map file in place from the meta scanner and tag info panels. The scanner list
' holds one item per found reference. The mode radio buttons decide how SaveSwaps,
' LoadSelectedItem and the null routines read each item's Tag and text. Item text uses the form
' "class - name", which the writers set and the parsers split. Selecting a tree node fills the tag
' info fields and opens the matching panel or plugin. The save, rename and checksum handlers write
' at fixed positions in the 16-byte tag table entries. Each write opens its own FileStream on
' Map.MapFile and closes it before returning.
Imports Functions.Functions
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports Xml_Library

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the chosen replacement into the file for the selected scanner items. The active mode
    ''' radio button picks one of three paths. The first is tag references, for many items at once.
    ''' The second is a reflexive count and pointer, and the third is a script string index. The
    ''' last two work only on the focused item.
    ''' </summary>
    Private Sub SaveSwaps(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSwap.Click
        Dim writer As BinaryWriter
        Dim stream As New FileStream(Map.MapFile, FileMode.Open)
        writer = New BinaryWriter(stream)
        Dim itemIndex As Integer
        Dim found As Object
        Dim scriptIndex As Integer
        ' In these two modes each item's Tag holds the file offset of the reference as a number,
        ' which Val turns into a position.
        If GetLoneIdOption().Checked Or GetDependencyOption().Checked Then
            Select Case Map.Format
                Case HaloMapStruct.HaloFormat.Halo2
                    For itemIndex = 0 To GetItemsListView().Items.Count - 1
                        If GetItemsListView().Items(itemIndex).Selected Then
                            writer.BaseStream.Seek(CLng(Val(GetItemsListView().Items(itemIndex).Tag)), SeekOrigin.Begin)
                            ' In dependency mode the reference starts with the class, stored
                            ' reversed, so the ID lands after it. In lone ID mode only the ID is
                            ' written at the offset.
                            If GetDependencyOption().Checked Then
                                WriteStringBytes(StrReverse(GetSwapTagComboBox().Text), writer)
                            End If
                            ' FindTagIndex resolves the class and name pair to a tag. The combo
                            ' pair must name an existing tag, which RefillSwapNames keeps true by
                            ' listing only names of the chosen class.
                            If GetSwapNameComboBox().Text <> "Nulled Out" Then
                                writer.Write(CInt(Map.Tags(FindTagIndex(GetSwapTagComboBox().Text, GetSwapNameComboBox().Text)).Identifier))
                                ' The item keeps the "class - name" form, so LoadSelectedItem and
                                ' NavigateToTag can split it again later.
                                GetItemsListView().Items(itemIndex).Text = GetSwapTagComboBox().Text + " - " + GetSwapNameComboBox().Text
                            Else
                                ' "Nulled Out" writes FF FF FF FF in place of an ID, the same four
                                ' bytes NullSelectedReferences writes.
                                writer.Write(CByte(255))
                                writer.Write(CByte(255))
                                writer.Write(CByte(255))
                                writer.Write(CByte(255))
                                GetItemsListView().Items(itemIndex).Text = GetSwapTagComboBox().Text + " - Nulled Out"
                            End If
                        End If
                    Next itemIndex
                Case HaloMapStruct.HaloFormat.Halo1
                    For itemIndex = 0 To GetItemsListView().Items.Count - 1
                        If GetItemsListView().Items(itemIndex).Selected Then
                            writer.BaseStream.Seek(CLng(Val(GetItemsListView().Items(itemIndex).Tag)), SeekOrigin.Begin)
                            ' Here a dependency holds the class, then a name pointer, then a zero
                            ' int, and then the ID. The name pointer is the tag's FilenameOffset
                            ' plus Map.MapMagic, or 0 when nulled.
                            If GetDependencyOption().Checked Then
                                WriteStringBytes(StrReverse(GetSwapTagComboBox().Text), writer)
                                If GetSwapNameComboBox().Text <> "Nulled Out" Then
                                    writer.Write(CInt(Map.Tags(FindTagIndex(GetSwapTagComboBox().Text, GetSwapNameComboBox().Text)).FilenameOffset + Map.MapMagic))
                                Else
                                    writer.Write(0)
                                End If
                                writer.Write(0)
                            End If
                            If GetSwapNameComboBox().Text <> "Nulled Out" Then
                                writer.Write(CInt(Map.Tags(FindTagIndex(GetSwapTagComboBox().Text, GetSwapNameComboBox().Text)).Identifier))
                                GetItemsListView().Items(itemIndex).Text = GetSwapTagComboBox().Text + " - " + GetSwapNameComboBox().Text
                            Else
                                writer.Write(CByte(255))
                                writer.Write(CByte(255))
                                writer.Write(CByte(255))
                                writer.Write(CByte(255))
                                GetItemsListView().Items(itemIndex).Text = GetSwapTagComboBox().Text + " - Nulled Out"
                            End If
                        End If
                    Next itemIndex
            End Select
            MsgBox("Reference swap complete!", MsgBoxStyle.Information, "Meta Scanner")
        ElseIf GetReflexiveOption().Checked Then
            writer.BaseStream.Seek(CLng(GetItemsListView().FocusedItem.Tag.Location), SeekOrigin.Begin)
            writer.Write(CInt(GetSwapTagComboBox().Text))
            ' The hex text becomes a pointer by adding MapMagic. For example, "1A0" is 416, so the
            ' stored value is 416 + MapMagic.
            writer.Write(CInt(Convert.ToInt32(GetSwapNameComboBox().Text, 16) + Map.MapMagic))
            GetItemsListView().FocusedItem.Text = "Count: " & GetSwapTagComboBox().Text & " Points To: 0x" & GetSwapNameComboBox().Text & " At: 0x" & Hex(GetItemsListView().FocusedItem.Tag.Location)
        ElseIf GetScriptOption().Checked Then
            ' found starts at -1 so an unmatched name can be told apart from index 0. Each
            ' matching entry overwrites it, so the last matching index wins.
            found = -1
            For scriptIndex = 0 To Map.ScriptRefCount
                If Map.Scripts(scriptIndex) = GetSwapNameComboBox().Text Then
                    found = scriptIndex
                End If
            Next scriptIndex
            If found = -1 Then
                MsgBox("String not found.", MsgBoxStyle.Exclamation, "A common typo...")
            Else
                writer.BaseStream.Seek(CLng(GetItemsListView().FocusedItem.Tag.Location), SeekOrigin.Begin)
                writer.Write(CShort(found))
                ' The script index is written as a 16-bit value, then the string length shifted
                ' left by 8. For a length of 5 that is 0x0500, stored little-endian as bytes 00
                ' 05.
                writer.Write(CShort(Map.Scripts(CInt(found)).Length) << 8)
                ' The tag combo is refreshed with the plain length, the same field
                ' LoadSelectedItem fills from the item's Mask.
                GetSwapTagComboBox().Text = Map.Scripts(CInt(found)).Length.ToString()
                GetItemsListView().FocusedItem.Text = "0x" & Hex(GetItemsListView().FocusedItem.Tag.Location) & ": " & found
            End If
        End If
        ' The writer is closed before the stream it wraps, and both are released so the map file
        ' is no longer held open.
        writer.Close()
        stream.Close()
        writer = Nothing
        stream = Nothing
    End Sub
    ''' <summary>
    ''' Copies the clicked scanner item back into the two combos, in the form SaveSwaps expects for
    ''' the current mode.
    ''' </summary>
    Private Sub LoadSelectedItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDependency.Click
        ' With On Error Resume Next, any failing statement is skipped. That covers a missing
        ' focused item or text without " - ", and the combos keep their old values.
        On Error Resume Next
        If GetItemsListView().Items.Count <> 0 Then
            If GetLoneIdOption().Checked Or GetDependencyOption().Checked Then
                Dim itemText As String = GetItemsListView().FocusedItem.Text
                ' For example, "bitm - abc" splits into "bitm" and "abc". FindString picks the
                ' first entry that starts with each part.
                GetSwapTagComboBox().SelectedIndex = GetSwapTagComboBox().FindString(Split(itemText, " - ")(0))
                GetSwapNameComboBox().SelectedIndex = GetSwapNameComboBox().FindString(Split(itemText, " - ")(1))
            ElseIf GetReflexiveOption().Checked Then
                ' Reflexive items show their count in decimal and their offset in hex, which
                ' matches how SaveSwaps parses them back.
                GetSwapTagComboBox().Text = CStr(GetItemsListView().FocusedItem.Tag.Count)
                GetSwapNameComboBox().Text = Hex(GetItemsListView().FocusedItem.Tag.Offset)
            ElseIf GetScriptOption().Checked Then
                GetSwapTagComboBox().Text = GetItemsListView().FocusedItem.Tag.Mask.ToString()
                ' The Reference field of the item's Tag indexes Map.Scripts. The name combo then
                ' shows the string that SaveSwaps will search for.
                GetSwapNameComboBox().Text = Map.Scripts(CInt(GetItemsListView().FocusedItem.Tag.Reference))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Changing the class refills the name combo with names of that class, so the class and name
    ''' pair always names a tag.
    ''' </summary>
    Private Sub RefillSwapNames(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSwapTag.SelectedIndexChanged
        FillComboByTagType(GetSwapNameComboBox(), GetSwapTagComboBox().Text)
    End Sub
    ''' <summary>
    ''' Dependency and lone ID modes allow multi-select because SaveSwaps and NullSelectedReferences
    ''' walk every selected item.
    ''' </summary>
    Private Sub EnableDependencyMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles radDependency.Click
        SetEditorVisible(True)
        GetItemsListView().MultiSelect = True
        GetSwapButton().Text = "Swap Dependency"
        GetMetaScannerXPander().CaptionText = "Dependency Swapper"
        GetSwapTagComboBox().Enabled = True
        ' The tag combo is filled before the name combo, because the names are filtered by the
        ' class text now chosen.
        FillComboWithExistingTags(GetSwapTagComboBox())
        FillComboByTagType(GetSwapNameComboBox(), GetSwapTagComboBox().Text)
        ReloadMetadata()
    End Sub
    Private Sub EnableLoneIdMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles radLoneID.Click
        SetEditorVisible(True)
        GetItemsListView().MultiSelect = True
        GetSwapButton().Text = "Swap LoneID"
        GetMetaScannerXPander().CaptionText = "Resource Repredictor"
        GetSwapTagComboBox().Enabled = True
        FillComboWithExistingTags(GetSwapTagComboBox())
        FillComboByTagType(GetSwapNameComboBox(), GetSwapTagComboBox().Text)
        ReloadMetadata()
    End Sub
    ''' <summary>
    ''' Reflexive mode is single-select because SaveSwaps uses only FocusedItem here.
    ''' </summary>
    Private Sub EnableReflexiveMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles radReflexive.Click
        SetEditorVisible(True)
        GetItemsListView().MultiSelect = False
        GetSwapButton().Text = "Update Reflexive"
        GetMetaScannerXPander().CaptionText = "Reflexive Editor"
        GetSwapTagComboBox().Enabled = True
        ReloadMetadata()
    End Sub
    Private Sub EnableReferenceSwapMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles radScriptReference.Click
        SetEditorVisible(True)
        GetItemsListView().MultiSelect = False
        GetSwapButton().Text = "Swap Reference"
        GetMetaScannerXPander().CaptionText = "Map Fucker-Upper"
        ' In script mode the tag combo only displays the mask or the length. SaveSwaps never reads
        ' it here, so it is disabled.
        GetSwapTagComboBox().Enabled = False
        ReloadMetadata()
    End Sub
    ''' <summary>
    ''' Shows or hides the two combos, the list and the swap button together, so they never appear
    ''' partly.
    ''' </summary>
    Private Sub SetEditorVisible(Optional ByVal isVisible As Boolean = True)
        GetSwapTagComboBox().Visible = isVisible
        GetSwapNameComboBox().Visible = isVisible
        GetItemsListView().Visible = isVisible
        GetSwapButton().Visible = isVisible
    End Sub
    ''' <summary>
    ''' Writes FF FF FF FF as the ID of every selected item and labels each one "Nulled Out". The
    ''' layout per format matches SaveSwaps.
    ''' </summary>
    Private Sub NullSelectedReferences(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNull.Click
        Dim writer As BinaryWriter
        Dim stream As New FileStream(Map.MapFile, FileMode.Open)
        writer = New BinaryWriter(stream)
        Dim itemIndex As Integer
        Select Case Map.Format
            Case HaloMapStruct.HaloFormat.Halo2
                For itemIndex = 0 To GetItemsListView().Items.Count - 1
                    If GetItemsListView().Items(itemIndex).Selected Then
                        writer.BaseStream.Seek(CLng(Val(GetItemsListView().Items(itemIndex).Tag)), SeekOrigin.Begin)
                        ' Skips the 4-byte class so that only the ID part of the reference
                        ' changes.
                        If GetDependencyOption().Checked Then
                            writer.BaseStream.Seek(4, SeekOrigin.Current)
                        End If
                        writer.Write(CByte(255))
                        writer.Write(CByte(255))
                        writer.Write(CByte(255))
                        writer.Write(CByte(255))
                        GetItemsListView().Items(itemIndex).Text = GetSwapTagComboBox().Text + " - Nulled Out"
                    End If
                Next itemIndex
            Case HaloMapStruct.HaloFormat.Halo1
                For itemIndex = 0 To GetItemsListView().Items.Count - 1
                    If GetItemsListView().Items(itemIndex).Selected Then
                        writer.BaseStream.Seek(CLng(Val(GetItemsListView().Items(itemIndex).Tag)), SeekOrigin.Begin)
                        If GetDependencyOption().Checked Then
                            ' In this layout the name pointer and the zero int come after the
                            ' class. Both are cleared before the ID is nulled.
                            writer.BaseStream.Seek(4, SeekOrigin.Current)
                            writer.Write(0)
                            writer.Write(0)
                        End If
                        writer.Write(CByte(255))
                        writer.Write(CByte(255))
                        writer.Write(CByte(255))
                        writer.Write(CByte(255))
                        GetItemsListView().Items(itemIndex).Text = GetSwapTagComboBox().Text + " - Nulled Out"
                    End If
                Next itemIndex
        End Select
        writer.Close()
        stream.Close()
        writer = Nothing
        stream = Nothing
    End Sub
    Private Sub NavigateToTag(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFind.Click
        ' Assumes the text is a 4-character class, then " - ", then the name. For "bitm - abc",
        ' Substring(0, 4) gives "bitm" and Substring(7) gives "abc".
        GetTagTree().SelectedNode = Map.Tags(FindTagIndex(GetItemsListView().FocusedItem.Text.Substring(0, 4), GetItemsListView().FocusedItem.Text.Substring(7))).Node
    End Sub
    ''' <summary>
    ''' Each control is flipped on its own. The menu check, the name combo and the swap button stay
    ''' in step only as long as they start in step.
    ''' </summary>
    Private Sub ToggleEditMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInvsDepMode.Click
        GetEditModeMenuItem().Checked = Not GetEditModeMenuItem().Checked
        GetSwapNameComboBox().Enabled = Not GetSwapNameComboBox().Enabled
        GetSwapButton().Enabled = Not GetSwapButton().Enabled
        ReloadMetadata()
    End Sub
    ''' <summary>
    ''' Selects only the items whose text contains "Unknown Reference" and deselects the rest. The
    ''' nulling that follows touches just those items.
    ''' </summary>
    Private Sub SelectUnknownReferences(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNullAll.Click
        Dim itemIndex As Integer
        For itemIndex = 0 To GetItemsListView().Items.Count - 1
            If InStr(GetItemsListView().Items(itemIndex).Text, "Unknown Reference") <> 0 Then
                GetItemsListView().Items(itemIndex).Selected = True
            Else
                GetItemsListView().Items(itemIndex).Selected = False
            End If
        Next itemIndex
        NullSelectedReferences(sender, e)
        MsgBox("Complete.", MsgBoxStyle.Information, "Good News")
    End Sub
    ''' <summary>
    ''' For each item whose text contains "FFFFFFFFFF", ignoring case, writes a zero int at that
    ''' item's Tag.Location. The item is also selected, and other selections are left as they are.
    ''' </summary>
    Private Sub NullFfEntries(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDefuck.Click
        Dim writer As New BinaryWriter(New FileStream(Map.MapFile, FileMode.Open))
        Dim itemIndex As Integer
        For itemIndex = 0 To GetItemsListView().Items.Count - 1
            If InStr(GetItemsListView().Items(itemIndex).Text, "FFFFFFFFFF", CompareMethod.Text) <> 0 Then
                GetItemsListView().Items(itemIndex).Selected = True
                writer.BaseStream.Seek(CLng(GetItemsListView().Items(itemIndex).Tag.Location), SeekOrigin.Begin)
                writer.Write(0)
            End If
        Next itemIndex
        writer.Close()
        writer = Nothing
        MsgBox("Complete.", MsgBoxStyle.Information, "Good News")
    End Sub
    ''' <summary>
    ''' Finds which tag's meta range holds the focused reflexive's offset, then shows the position
    ''' relative to that tag's metadata.
    ''' </summary>
    Private Sub ShowReflexiveDataAtOffset(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAdvReflexive.Click
        Dim offset As Integer = CInt(GetItemsListView().FocusedItem.Tag.Offset)
        Dim tagIndex As Integer
        For tagIndex = 0 To Map.TagCount - 1
            ' The range runs from MetaOffset up to but not including MetaOffset + MetaSize. With
            ' MetaOffset 0x1000 and size 0x200, offset 0x1050 reports 0x50. Overlapping ranges
            ' would give one box each.
            If offset >= Map.Tags(tagIndex).MetaOffset And offset < Map.Tags(tagIndex).MetaOffset + Map.Tags(tagIndex).MetaSize Then
                MsgBox("Tag: " & Map.Tags(tagIndex).TagType & " -- " & Map.Tags(tagIndex).Filename & vbCrLf & "Offset: 0x" & Hex(offset - Map.Tags(tagIndex).MetaOffset), MsgBoxStyle.Information, "Reflexive Data")
            End If
        Next tagIndex
    End Sub
    Private Sub ResetMapView(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileClose.Click
        System.Windows.Forms.Application.DoEvents()
        Map.Tags = Nothing
        ' The tag array is replaced by a one-element array, not left at Nothing. Code that indexes
        ' Tags(0) still finds an entry.
        Map.Tags = New TagInfoStruct(0) {}
        ' An empty MapFile marks that no map is open. Every file routine here opens Map.MapFile by
        ' that path.
        Map.MapFile = ""
        GetItemsListView().Clear()
        GetTagTree().Nodes.Clear()
        Me.Text = "ADI"
        GetPluginGroup().Visible = False
        GetHalo1DataXPander().Visible = False
        GetHalo2DataXPander().Visible = False
    End Sub
    Private Sub ExitApplication(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        System.Windows.Forms.Application.DoEvents()
        Me.Close()
    End Sub
    Private Sub NoOpHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' A double-click on a tag node opens the hex view of that tag's metadata.
    ''' </summary>
    Private Sub ShowTagHex(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trwTagViewer.NodeMouseDoubleClick
        ' Only tag nodes carry a numeric Tag, which is the index into Map.Tags. Other nodes are
        ' ignored.
        If IsNumeric(e.Node.Tag) Then
            Dim viewer As New HexViewerForm(CInt(e.Node.Tag), Map, Me)
            viewer.Show()
        End If
    End Sub

    ''' <summary>
    ''' On selecting a tag node, fills the info fields and lists its references. It then shows the
    ''' panel for its class and lets a plugin file for that class take over the editor.
    ''' </summary>
    Private Sub TreeNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trwTagViewer.AfterSelect
        If IsNumeric(e.Node.Tag) Then
            System.Windows.Forms.Application.DoEvents()
            DisplayTagDetails(CInt(e.Node.Tag))
            ' SelectedTagIndex is the index that SaveCurrentTag later writes back through.
            SelectedTagIndex = CInt(e.Node.Tag)
            System.Windows.Forms.Application.DoEvents()
            ' The reader is opened just for ShowTagReferences and closed right after, so the file
            ' is not held open while panels load.
            Dim reader As New BinaryReader(New FileStream(Map.MapFile, FileMode.Open))
            System.Windows.Forms.Application.DoEvents()
            ShowTagReferences(CInt(e.Node.Tag), reader)
            reader.Close()
            reader = Nothing
            ' Any plugin from the previously selected tag is removed and unloaded first. Only one
            ' plugin control is ever hosted at a time.
            If Not _loadedPlugin Is Nothing Then
                GetMetaEditorXPander().Controls.Remove(CType(_loadedPlugin, Control))
                _loadedPlugin.Unload()
                _loadedPlugin = Nothing
            End If
            System.Windows.Forms.Application.DoEvents()
            ' These four classes get their own panel. Each branch hides the other panels before it
            ' shows its own.
            If Map.Tags(CInt(e.Node.Tag)).TagType = "snd!" Then
                SetBitmapPanelVisible(False)
                SetInputPanelVisible(False)
                SetScenarioPanelVisible(False)
                SetModelPanelVisible(False)
                SetSoundPanelVisible(True)
                LoadMapInfo(CInt(e.Node.Tag), True)
            ElseIf Map.Tags(CInt(e.Node.Tag)).TagType = "bitm" Then
                SetSoundPanelVisible(False)
                SetInputPanelVisible(False)
                SetScenarioPanelVisible(False)
                SetModelPanelVisible(False)
                SetBitmapPanelVisible(True)
                LoadBitmaps(CInt(e.Node.Tag), True)
            ElseIf Map.Tags(CInt(e.Node.Tag)).TagType = "sbsp" Then
                SetSoundPanelVisible(False)
                SetInputPanelVisible(False)
                SetBitmapPanelVisible(False)
                SetModelPanelVisible(False)
                SetScenarioPanelVisible(True)
                LoadBspData(CInt(e.Node.Tag))
            ElseIf Map.Tags(CInt(e.Node.Tag)).TagType = "mode" Then
                SetSoundPanelVisible(False)
                SetInputPanelVisible(False)
                SetScenarioPanelVisible(False)
                SetBitmapPanelVisible(False)
                SetModelPanelVisible(True)
                LoadModelTable(CInt(e.Node.Tag))
            End If
            ' A plugin file for the class overrides the panel chosen above. The ".txt" form is
            ' checked first, so it wins over ".xml" when both exist.
            If File.Exists(System.Windows.Forms.Application.StartupPath & "\Plugins\" & Map.Tags(CInt(e.Node.Tag)).TagType & ".txt") Then
                System.Windows.Forms.Application.DoEvents()
                SetBitmapPanelVisible(False)
                SetSoundPanelVisible(False)
                SetModelPanelVisible(False)
                SetScenarioPanelVisible(False)
                SetInputPanelVisible(True)
                LoadTagPlugins(SelectedTagIndex)
            ElseIf File.Exists(System.Windows.Forms.Application.StartupPath & "\Plugins\" & Map.Tags(CInt(e.Node.Tag)).TagType & ".xml") Then
                SetBitmapPanelVisible(False)
                SetSoundPanelVisible(False)
                SetInputPanelVisible(False)
                SetScenarioPanelVisible(False)
                SetModelPanelVisible(False)
                _loadedPlugin = New XMLGUI(Map, Map.Tags(CInt(e.Node.Tag)).TagType, CInt(e.Node.Tag), CInt(Map.Tags(CInt(e.Node.Tag)).MetaOffset))
                ' The XML plugin is kept only if it reports that it handles this tag. Otherwise it
                ' is unloaded and no panel stays visible.
                If Not _loadedPlugin.TagHandled Then
                    _loadedPlugin.Unload()
                    _loadedPlugin = Nothing
                Else
                    ' A fixed position with no docking places the plugin below the panel's caption
                    ' area.
                    _loadedPlugin.Location = New Point(2, 26)
                    _loadedPlugin.Dock = DockStyle.None
                    GetMetaEditorXPander().Controls.Add(CType(_loadedPlugin, Control))
                    _loadedPlugin.Visible = True
                    _loadedPlugin.BringToFront()
                End If
            End If
            NotifyTagChanged()
        End If
    End Sub
    ''' <summary>
    ''' Fills the tag info fields from Map.Tags(index). The offset and ID are shown in hex and the
    ''' size in decimal, the same bases the Write functions parse.
    ''' </summary>
    Public Sub DisplayTagDetails(ByVal index As Integer)
        Try
            Me.GetTagTextBox().Text = Me.Map.Tags(index).Filename
            ' MaxLength is set to the current name length. A typed name can never be longer than
            ' the stored one, as WriteTagFilename requires.
            Me.GetTagTextBox().MaxLength = Me.Map.Tags(index).Filename.Length
            Me.GetTagTextBox().SelectionStart = 0
        Catch
        End Try
        Me.GetMetaOffsetTextBox().Text = Hex(Me.Map.Tags(index).MetaOffset)
        Me.GetMetaSizeTextBox().Text = CStr(Me.Map.Tags(index).MetaSize)
        Me.GetIdentifierTextBox().Text = Hex(Me.Map.Tags(index).Identifier)
        Me.GetTagComboBox().SelectedIndex = Me.GetTagComboBox().FindStringExact(Me.Map.Tags(index).TagType)
    End Sub
    ''' <summary>
    ''' Overwrites the tag's name in place at its FilenameOffset. The new name must be no longer
    ''' than the old one. Shorter names are padded with null characters, so "abcd" over a
    ''' 6-character name becomes "abcd" plus two nulls.
    ''' </summary>
    Public Function WriteTagFilename(ByVal index As Integer, ByVal newName As String)
        ' The bytes are written through the reader's BaseStream. FileMode.Open without an access
        ' argument opens the file for both reading and writing.
        Dim fileStream As New FileStream(Map.MapFile, FileMode.Open)
        Dim reader As New BinaryReader(fileStream)
        Dim nameLength As Integer = Me.Map.Tags(index).Filename.Length
        reader.BaseStream.Seek(Map.Tags(index).FilenameOffset, SeekOrigin.Begin)

        If (newName.Length <> nameLength) Then
            Do
                If (Len(newName) < nameLength) Then
                    newName = newName & vbNullChar
                End If
            Loop Until Len(newName) = nameLength
        End If
        Dim charIndex As Integer
        For charIndex = 1 To nameLength
            reader.BaseStream.WriteByte(Asc(Mid(newName, charIndex, 1)))
        Next charIndex

        reader.Close()
        fileStream.Close()
        reader = Nothing
        fileStream = Nothing
    End Function
    ''' <summary>
    ''' Writes a 4-character class into the first field of the tag's 16-byte table entry, reversed.
    ''' For example, "bitm" is stored as "mtib". Any other length writes nothing.
    ''' </summary>
    Public Function WriteTagType(ByVal index As Object, ByVal tagType As Object) As String
        If Len(tagType) = 4 Then
            Dim reader As BinaryReader
            Dim fileStream As New FileStream(Map.MapFile, FileMode.Open)
            reader = New BinaryReader(fileStream)
            ' Entry index 3, for example, starts at TagsStart + 48.
            reader.BaseStream.Seek(Map.TagsStart + (index * 16), SeekOrigin.Begin)
            tagType = StrReverse(tagType)
            reader.BaseStream.WriteByte(Asc(Mid(tagType, 1, 1)))
            reader.BaseStream.WriteByte(Asc(Mid(tagType, 2, 1)))
            reader.BaseStream.WriteByte(Asc(Mid(tagType, 3, 1)))
            reader.BaseStream.WriteByte(Asc(Mid(tagType, 4, 1)))
            reader.Close()
            fileStream.Close()
            reader = Nothing
            fileStream = Nothing
        End If
    End Function
    ''' <summary>
    ''' Stores the hex meta offset text as a pointer by adding MapMagic. It goes in the field at
    ''' byte 8 of the tag entry.
    ''' </summary>
    Public Function WriteTagMetaOffset(ByVal index As Integer, ByVal value As String) As String
        Dim fileStream As New FileStream(Map.MapFile, FileMode.Open)
        Dim writer As New BinaryWriter(fileStream)
        writer.BaseStream.Seek(Map.TagsStart + (index * 16) + 8, SeekOrigin.Begin)
        writer.Write(CInt(CLng("&h" & value) + Map.MapMagic))
        writer.Close()
        fileStream.Close()
        writer = Nothing
        fileStream = Nothing
    End Function
    ''' <summary>
    ''' Writes a hex value, such as "1F" giving 31, into the field at byte 4 of the tag entry. That
    ''' is the field DisplayTagDetails shows as the identifier.
    ''' </summary>
    Public Function WriteTagHexField(ByVal index As Integer, ByVal value As String) As String
        Dim fileStream As New FileStream(Map.MapFile, FileMode.Open)
        Dim writer As New BinaryWriter(fileStream)
        writer.BaseStream.Seek(Map.TagsStart + (index * 16) + 4, SeekOrigin.Begin)
        writer.Write(CInt("&h" & value))
        writer.Close()
        fileStream.Close()
        writer = Nothing
        fileStream = Nothing
    End Function
    ''' <summary>
    ''' Writes the size as a decimal int into the field at byte 12 of the tag entry.
    ''' </summary>
    Public Function WriteTagSizeField(ByVal index As Integer, ByVal value As String) As String
        Dim fileStream As New FileStream(Map.MapFile, FileMode.Open)
        Dim writer As New BinaryWriter(fileStream)
        writer.BaseStream.Seek(Map.TagsStart + (index * 16) + 12, SeekOrigin.Begin)
        writer.Write(CInt(value))
        writer.Close()
        fileStream.Close()
        writer = Nothing
        fileStream = Nothing
    End Function
    ''' <summary>
    ''' Writes the class, name, meta offset and size of the selected tag. The identifier field is
    ''' not written here.
    ''' </summary>
    Private Sub SaveCurrentTag(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveTagInfo.Click
        System.Windows.Forms.Application.DoEvents()
        WriteTagType(SelectedTagIndex, GetTagComboBox().Text)
        WriteTagFilename(SelectedTagIndex, GetTagTextBox().Text)
        WriteTagMetaOffset(SelectedTagIndex, GetMetaOffsetTextBox().Text)
        WriteTagSizeField(SelectedTagIndex, GetMetaSizeTextBox().Text)
        ' Reloading the map rebuilds the in-memory tags, so they match what was just written.
        LoadMap(Me.Map.MapFile, False)
    End Sub
    ''' <summary>
    ''' With rename mode checked, a label edit on a tag node renames that tag in the file and in
    ''' Map.Tags.
    ''' </summary>
    Private Sub RenameTagFile(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles trwTagViewer.AfterLabelEdit
        Dim newLabel As String = e.Label
        If (GetRenameMenuItem().Checked) Then
            If (IsNumeric(GetTagTree().SelectedNode.Tag)) Then
                Try
                    ' e.Label is Nothing when the edit is cancelled. The Length call then throws,
                    ' and the Catch leaves the file, the name and the node's label unchanged.
                    If e.Label.Length > Me.Map.Tags(CInt(GetTagTree().SelectedNode.Tag)).Filename.Length Then
                        ' A longer label is cut to the stored name length. For example, a
                        ' 10-character label over a 6-character name keeps its first 6 characters,
                        ' as WriteTagFilename requires.
                        newLabel = e.Label.Substring(0, Me.Map.Tags(CInt(GetTagTree().SelectedNode.Tag)).Filename.Length)
                    End If
                    WriteTagFilename(CInt(GetTagTree().SelectedNode.Tag), newLabel)
                    ' The in-memory name is updated only after the file write succeeds.
                    Me.Map.Tags(CInt(GetTagTree().SelectedNode.Tag)).Filename = newLabel
                Catch
                    ' A failed write, e.g. a map that cannot be opened, keeps the old label too.
                    e.CancelEdit = True
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Recomputes the map checksum and writes it back. Hash is set from the new checksum before
    ''' WriteChecksum runs and before either label is refreshed.
    ''' </summary>
    Private Sub RecalculateChecksum(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuChecksums.Click
        ComputeChecksum()
        Me.Map.Hash = Me.Map.Checksum
        GetChecksumLabel().Text = "Checksum - 0x" + Hex(Me.Map.Checksum)
        WriteChecksum()
        GetHashLabel().Text = "Hash - 0x" + Hex(Me.Map.Hash)
        MsgBox("Wrote checksum 0x" + Hex(Me.Map.Hash), MsgBoxStyle.Information, "Checksum Recalculator")
    End Sub
End Class
