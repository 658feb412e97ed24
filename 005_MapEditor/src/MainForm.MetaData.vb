' Handles the map editor's menu commands and moves tag metadata between the loaded map and loose
' files. ExportTagData writes a tag's meta words to a .meta file and a pipe-separated .data file
' that records, by byte offset, each pointer, tag reference and string reference found in them.
' InjectMetadata reads such a .data file back and rewrites those words at the tag's place in a map
' stream, and UpdateTagReferences runs it once for each entry of a tags list. ScanReflexives
' follows pointers out of a tag's words, appends each pointed-to tag once and records where it
' went so later pointers reuse that copy. All of them share the form's Map, whose MapMagic turns
' file offsets into pointer values and back.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Variables and Arrays "
#End Region

#Region " Events "
    ''' <summary>
    ''' Compiling is refused until IsStringTableShifted reports True. Otherwise BuildMap builds from
    ''' the chosen .meta file and the map at Map.MapFile is reloaded, passing True as LoadMap's
    ''' second argument where the menu toggles below pass False.
    ''' </summary>
    Private Sub OnCompileClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCompiler.Click
        With GetOpenDialog()
            .Title = "Select the high-level file to compile."
            .Filter = "Binary Metadata|*.meta|All Files|*.*"
            .FileName = "*.meta"
            If .ShowDialog = DialogResult.OK Then
                If IsStringTableShifted() = True Then
                    ' The start time is taken before BuildMap and the finish time when the message
                    ' is built, so the box spans both the build and the reload.
                    Dim compileStart As DateTime = Date.Now
                    BuildMap(.FileName)
                    LoadMap(Map.MapFile, True)
                    MsgBox("Start Time: " & compileStart.ToString & vbCrLf & "Finish Time: " & Date.Now.ToString, MsgBoxStyle.Information, "Ya-Hoo!")
                Else
                    MsgBox("Shift the string table before attempting a compile. >_<", MsgBoxStyle.Exclamation, "You stupid moron...")
                End If
            End If
        End With
    End Sub

    Private Sub OnAboutClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAbout.Click
        Dim about As New AboutForm
        about.ShowDialog()
        about = Nothing
    End Sub

    Private Sub OnEditTagClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuBlueGuerilla.Click 'Tag Editor
        ' The template name is the tag type with "<fx>" replaced by "_fx_", since < and > cannot
        ' appear in Windows file names; it is looked for as an .xml file in the Tag Templates
        ' folder beside the executable.
        If System.IO.File.Exists(Application.StartupPath & "\Tag Templates\" & Replace(Map.Tags(SelectedTagIndex).TagType, "<fx>", "_fx_") & ".xml") Then
            Dim F As New TagEditor
            F.SelectedTagIndex = SelectedTagIndex
            F.Map = Map
            ' Show opens the editor without blocking, so this form stays usable while the editor
            ' is open.
            F.Show()
        Else
            MsgBox("No template exists for a tag of this type.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Moron...")
        End If
    End Sub

    Private Sub OnToggleSortedClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAlphabetize.Click 'Alphabetize Items
        ' The menu check and the tree's Sorted flag are each flipped rather than set, so they
        ' agree only while they started out agreeing. When a map is open it is then reloaded so
        ' the tree is rebuilt under the new setting.
        GetSortMenuItem().Checked = Not GetSortMenuItem().Checked
        GetTagTree().Sorted = Not GetTagTree().Sorted
        If Map.MapFile <> "" Then LoadMap(Map.MapFile, False)
    End Sub

    Private Sub OnEnableLabelEditClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSbTagType.Click 'Item Renaming
        ' The two rename items act as a pair. This one clears Disable and checks Enable before
        ' turning on tree label editing, and the reload rebuilds the tree.
        GetDisableRenameMenuItem().Checked = False
        GetEnableRenameMenuItem().Checked = True
        GetTagTree().LabelEdit = True
        If Map.MapFile <> "" Then LoadMap(Map.MapFile, False)
    End Sub

    Private Sub OnDisableLabelEditClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSbFolders.Click 'Disable Renaming
        GetEnableRenameMenuItem().Checked = False
        GetDisableRenameMenuItem().Checked = True
        GetTagTree().LabelEdit = False
        If Map.MapFile <> "" Then LoadMap(Map.MapFile, False)
    End Sub

    Private Sub OnSetDefaultEditorClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDefaultEditor.Click
        ' Only a Yes answer writes anything; any other answer falls through the Select and leaves
        ' the registry untouched.
        Select Case MsgBox("Are you sure you want to set ADI as your default map editor?", MsgBoxStyle.YesNo, "ADI")
            Case Is = MsgBoxResult.Yes
                'Lets get this party started!
                Dim Key As Microsoft.Win32.RegistryKey
                ' This creates an "ADI" file type with an open command and an icon, then points
                ' the ".map" extension at it. The command quotes the program and the map, so a
                ' path with spaces stays one argument.
                Key = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("ADI")
                Key.SetValue("", "Halo Map File")
                Key.Close()
                Key = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("ADI\shell\open\command")
                Key.SetValue("", """" & Application.ExecutablePath & """ ""%1""")
                Key.Close()
                Key = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("ADI\DefaultIcon")
                ' The ",0" suffix selects the first icon resource in the executable.
                Key.SetValue("", Application.ExecutablePath & ",0")
                Key.Close()
                Key = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(".map")
                Key.SetValue("", "ADI")
                Key.Close()
        End Select
    End Sub

    Private Sub OnOpenMapInfoClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSSE.Click
        ' The info form is shown without blocking; clearing the local only drops this reference,
        ' and the form stays open.
        Dim InfoForm As New MapInfoForm(Map)
        InfoForm.Show()
        InfoForm = Nothing
    End Sub

    Private Sub OnZeroPadClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuZeroPad.Click
        PadMapWithZeros()
    End Sub

    Private Sub OnOpenXapienClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuXapien.Click
        Dim SavedTitle As String = Me.Text
        ' The title is swapped and the form hidden while the viewer runs. ShowDialog blocks until
        ' the viewer closes, after which the form reappears with its saved title.
        Me.Text = "Boogasdga"
        Me.Hide()

        Dim Viewer As New Xapien.Xapien
        Viewer.MapStruct = Map
        Viewer.ShowDialog()
        Viewer = Nothing

        Me.Show()
        Me.Text = SavedTitle
    End Sub

    Private Sub OnAddRawToEndClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddRawToEnd.Click
        With GetOpenDialog()
            .Filter = "Binary Metadata|*.meta"
            If .ShowDialog = DialogResult.OK Then
                ' The chosen .meta file is passed to InjectModels. Cancelling the dialog does
                ' nothing.
                InjectModels(.FileName)
            End If
        End With
    End Sub

    Private Sub OnFindLocationClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFindLocation.Click
        ' The input is read as hex, so "800" means 0x800; text that is not hex makes CInt throw.
        ' Cancel or an empty box gives "", and nothing is looked up.
        Dim LocationText As String = InputBox("Where is the location (in hex) to decypher?", "Location Finder", "800")
        If LocationText = "" Then Exit Sub
        ' For input "1A40" this gives 6720. Every tag whose range from MetaOffset up to but not
        ' including MetaOffset + MetaSize holds it gets its own box: a tag at 0x1A00 of size 0x100
        ' reports offset 0x40. When no tag matches, nothing is shown.
        Dim FileOffset As Integer = CInt("&H" & LocationText)
        Dim j As Integer
        For j = 0 To Map.TagCount - 1
            If FileOffset >= Map.Tags(j).MetaOffset And FileOffset < Map.Tags(j).MetaOffset + Map.Tags(j).MetaSize Then
                MsgBox("Tag: " & Map.Tags(j).TagType & " -- " & Map.Tags(j).Filename & vbCrLf & "Offset: " & "0x" & Hex(FileOffset - Map.Tags(j).MetaOffset), vbOKOnly Or MsgBoxStyle.Information, "Location Data")
            End If
        Next j
    End Sub
#End Region

#Region " Functions And Subs "
    ''' <summary>
    ''' The reader supplies the map bytes. includeFilename only adds outputPath as a fifth field to
    ''' tag reference rows.
    ''' </summary>
    Public Sub ExportTagData(ByVal tagIndex As Integer, ByVal outputPath As String, ByVal reader As BinaryReader, Optional ByVal includeFilename As Boolean = False)
        Dim MetaValues() As String
        ' MetaSize / 4 is the count of 32-bit words, so a 0x200-byte tag gives 128 entries. They
        ' are written back as Int32 values in the same order, so offsets in the .meta file match
        ' the j * 4 offsets in the .data rows.
        ReadStringArray(Map.Tags(tagIndex).MetaOffset, Map.Tags(tagIndex).MetaSize / 4, MetaValues, reader)
        Dim BinWriter As New BinaryWriter(New FileStream(outputPath, FileMode.Create))
        Dim k As Integer
        For k = 0 To MetaValues.Length - 1
            BinWriter.Write(CInt(MetaValues(k)))
        Next k
        BinWriter.Close()
        BinWriter = Nothing
        '---Write data file...
        Dim Writer As New StreamWriter(outputPath + ".data")
        Writer.AutoFlush = True
        Writer.WriteLine("Filename|" & Map.Tags(tagIndex).Filename)
        ' A tag type of four Chr(255) characters is written as "null".
        Writer.WriteLine("TagType|" & IIf(Map.Tags(tagIndex).TagType = Chr(255) & Chr(255) & Chr(255) & Chr(255), "null", Map.Tags(tagIndex).TagType))
        Dim Word As Integer
        Dim TagId As Long
        Dim j As Integer
        Dim PointerOffset As Long
        For j = 0 To MetaValues.Length - 1
            Word = MetaValues(j)
            ' Words of 0, -1 and -1162167622 are skipped before any test, so they never produce a
            ' row.
            If Word = 0 Or Word = -1 Or Word = -1162167622 Then Continue For
            PointerOffset = Word - Map.MapMagic
            If IsInMapMagicRange(Word) = True Then 'Reflexive!
                If Map.Tags(tagIndex).TagType <> "sbsp" Then
                    ' Only pointers landing inside this same tag are kept, with an inclusive upper
                    ' bound. With MapMagic 1000, MetaOffset 200 and MetaSize 64, a word of 1216
                    ' gives row offset 16, and InjectMetadata later rebuilds it as MapMagic +
                    ' MetaOffset + 16 at the tag's new place.
                    If PointerOffset >= Map.Tags(tagIndex).MetaOffset And PointerOffset <= Map.Tags(tagIndex).MetaOffset + Map.Tags(tagIndex).MetaSize Then
                        ' The fourth field is the word just before the pointer, 0 for the first word.
                        Writer.WriteLine("Reflexive|" & (j * 4).ToString & "|" & (PointerOffset - Map.Tags(tagIndex).MetaOffset).ToString & "|" & CInt(If(j >= 1, MetaValues(j - 1), 0)).ToString)
                    End If
                End If
            ElseIf HasTagIdentifier(MetaValues(j)) = True Then 'Tag reference
                ' The identifier is resolved to its tag through FindTagIndexById, and that tag's
                ' filename and type are written. A later import can then look the tag up by name
                ' and type rather than by identifier.
                TagId = CLng(MetaValues(j))
                If includeFilename = True Then
                    Writer.WriteLine("TagReference|" & (j * 4).ToString & "|" & Map.Tags(CInt(FindTagIndexById(CInt(TagId)))).Filename & "|" & Map.Tags(CInt(FindTagIndexById(CInt(TagId)))).TagType & "|" & outputPath)
                Else
                    Writer.WriteLine("TagReference|" & (j * 4).ToString & "|" & Map.Tags(CInt(FindTagIndexById(CInt(TagId)))).Filename & "|" & Map.Tags(CInt(FindTagIndexById(CInt(TagId)))).TagType)
                End If
            Else 'Doesn't exist, so it's a string reference
                ' Length is taken from bits 8-15 of the first IntSplit half, so a half of 0x0A00
                ' gives 10. InjectMetadata writes it back the same way with "<< 8".
                Dim Length As Integer = (CLibrary.AdiHelpers.IntSplit(CInt(MetaValues(j)), 1) And &HFF00) >> 8
                Dim Location As Integer = CLibrary.AdiHelpers.IntSplit(CInt(MetaValues(j)), 2)
                ' Only pairs that IsValidScriptRef accepts are written. The row holds the script
                ' text itself, so InjectMetadata can search for it by value.
                If IsValidScriptRef(Location, Length) = True Then
                    Writer.WriteLine("StringReference|" & (j * 4).ToString & "|" & Map.Scripts(Location) & "|" & Length.ToString)
                End If 'Not guaranteed to be among the strings, thug.
            End If 'Bsp reference
            ' This test runs for every word of an sbsp tag that was not skipped, after whichever
            ' branch above ran. One word can therefore give both a tag or string row and a
            ' BspReflexive row.
            If Map.Tags(tagIndex).TagType = "sbsp" Then
                If IsInMapRangeAt(Word, Map.Bsp(FindBspIndexByTag(tagIndex)).Magic) Then
                    ' The BSP's own Magic, found through FindBspIndexByTag, replaces MapMagic
                    ' here, so the offset is relative to that BSP. As in Reflexive rows, the
                    ' fourth field is the previous word.
                    Writer.WriteLine("BspReflexive|" & (j * 4).ToString & "|" & (Word - Map.Bsp(FindBspIndexByTag(tagIndex)).Magic).ToString & "|" & CInt(If(j >= 1, MetaValues(j - 1), 0)))
                End If
            End If
        Next j
        Writer.Close()
        Writer = Nothing
        MetaValues = Nothing
        ' For sbsp tags the meshes are exported into the folder that holds outputPath, and that
        ' folder is created first if it is missing.
        If Map.Tags(tagIndex).TagType = "sbsp" Then
            ' The output path must contain a \ or /, because the folder is everything before
            ' the last one.
            If Not Directory.Exists(outputPath.Substring(0, outputPath.LastIndexOfAny("\/".ToCharArray))) Then
                Directory.CreateDirectory(outputPath.Substring(0, outputPath.LastIndexOfAny("\/".ToCharArray)))
            End If
            ExportBspMeshes(outputPath.Substring(0, outputPath.LastIndexOfAny("\/".ToCharArray)))
        End If
    End Sub

    ''' <summary>
    ''' The first two lines of the data file are the Filename and TagType headers. Every later line
    ''' is applied until an empty line or the end of the file. When tags is given, tagIndex indexes
    ''' it instead of Map.Tags, and tag references are looked up among its first count tags first.
    ''' </summary>
    Public Sub InjectMetadata(ByVal tagIndex As Integer, ByVal dataFile As String, ByRef stream As FileStream, Optional ByVal nullMissingRefs As Boolean = False, Optional ByVal showReport As Boolean = False, Optional ByVal tags() As Functions.Functions.TagInfoStruct = Nothing, Optional ByVal count As Integer = 0, Optional ByVal buildStringReferences As Boolean = False)
        ' The data lines are pipe-separated. Field 0 names the row kind and, except in Magic rows,
        ' field 1 is a byte offset into the tag.
        Dim Reader As New StreamReader(dataFile)
        Dim Writer As New BinaryWriter(stream)
        ' Information serves as six counters: X for tag references, Y for pointer rows and Z for
        ' string references. Min counts rows seen and Max counts rows written.
        Dim Information As New BoundsInts
        Dim FilenameFields() As String = Split(Reader.ReadLine, "|")
        Dim TagTypeFields() As String = Split(Reader.ReadLine, "|")
        Dim Fields() As String = Split(Reader.ReadLine, "|")
        ' A Magic row may change Map.MapMagic for the rest of this file. Saving it here and
        ' restoring it after the loop keeps that change inside this call.
        Dim SavedMagic As Long = Map.MapMagic
        Dim MetaOffset As Long
        ' MetaOffset is the tag's start in the stream, and each row's offset is added to it. With
        ' MetaOffset 0x4000, a row at 16 is written at 0x4010.
        If tags Is Nothing Then MetaOffset = Map.Tags(tagIndex).MetaOffset Else MetaOffset = tags(tagIndex).MetaOffset
        Do While (Not Fields(0) = "")
            If Not Fields(0) = "Magic" Then Writer.BaseStream.Seek(MetaOffset + CInt(Fields(1)), SeekOrigin.Begin)
            Select Case Fields(0)
                Case Is = "Magic"
                    If TagTypeFields(1) = "sbsp" Then
                        ' For sbsp data, MapMagic is set so that MapMagic + MetaOffset equals the
                        ' given value, so each later pointer row writes that value plus its own
                        ' offset. Magic rows in other tag types change nothing.
                        Map.MapMagic = CLng(Fields(1)) - MetaOffset
                        'Now we need to change the Bsp magic for that tag.
                        MsgBox("Don't forget to change the Bsp magic for this tag! It should now be " & Fields(1) & ".", MsgBoxStyle.Information, "Bsp Magic")
                    End If
                Case Is = "Reflexive"
                    Information.MinY += 1
                    Writer.Write(CType(Map.MapMagic + MetaOffset + CInt(Fields(2)), Integer))
                    Information.MaxY += 1
                Case Is = "Structure"
                    Information.MinY += 1
                    ' Structure rows skip the first 4 bytes at their offset and put the pointer in
                    ' the word after them.
                    Writer.BaseStream.Seek(4, SeekOrigin.Current)
                    Writer.Write(CType(Map.MapMagic + MetaOffset + CInt(Fields(2)), Integer))
                    Information.MaxY += 1
                Case Is = "BspReflexive"
                    ' BspReflexive rows are only counted in MinY. Nothing is written and MaxY is
                    ' not raised, so they show as unfixed in the report.
                    Information.MinY += 1
                Case Is = "StringReference"
                    Information.MinZ += 1
                    Dim StringLibraryLocation As Integer = -1
                    Try
                        Dim i As Integer
                        ' The search runs from 0 through ScriptRefCount inclusive and does not
                        ' stop at a match, so the last equal entry wins.
                        For i = 0 To Map.ScriptRefCount
                            If Map.Scripts(i) = Fields(2) Then StringLibraryLocation = i
                        Next
                        ' When buildStringReferences is set, a missing string is added through
                        ' AppendScript, and its result becomes the index.
                        If StringLibraryLocation = -1 And buildStringReferences Then StringLibraryLocation = AppendScript(Fields(2), Writer)
                        If Not StringLibraryLocation = -1 Then
                            ' The reference is two Int16 values: the string index, then the length
                            ' shifted left by 8. This matches how ExportTagData reads bits 8-15,
                            ' so a length of 10 is written as 0x0A00.
                            Writer.Write(CShort(StringLibraryLocation))
                            Writer.Write(CShort(Fields(3)) << 8)
                            Information.MaxZ += 1
                        Else
                            ' Without a match, script entry 1 and its length are written instead,
                            ' and MaxZ is not raised.
                            Writer.Write(CShort(1))
                            Writer.Write(CShort(Map.Scripts(1).Length) << 8)
                        End If
                    Catch
                        MsgBox("Couldn't fix a string reference, not sure why. These guys are little bastards for sure...", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Eckseptshon!")
                    End Try
                Case Is = "TagReference"
                    Information.MinX += 1
                    Try
                        'Lets fix this
                        Writer.Write(CInt(If(FindIdentifier(Fields(2), Fields(3), tags, count), Map.Tags(FindTagIndex(Fields(3), Fields(2))).Identifier)))
                        Information.MaxX += 1
                    Catch
                        ' When the identifier could not be written, references of type bitm, snd!,
                        ' mode and PMOD become four 0xFF bytes, which is -1 as an Int32. With
                        ' nullMissingRefs set, every such reference does. Other types get what
                        ' GetIdentifierByTagType returns for their type.
                        If Fields(3) = "bitm" Or Fields(3) = "snd!" Or Fields(3) = "mode" Or Fields(3) = "PMOD" Or nullMissingRefs = True Then
                            Writer.Write(CType(255, Byte))
                            Writer.Write(CType(255, Byte))
                            Writer.Write(CType(255, Byte))
                            Writer.Write(CType(255, Byte))
                        Else
                            Writer.Write(CInt(GetIdentifierByTagType(Fields(3))))
                        End If
                    End Try
                Case Is = "Interflexive"
                    ' A pointer into another tag's meta: field 2 is the offset inside the tag of type
                    ' field 3 named in field 5, looked up among tags first and then in the map.
                    Information.MinY += 1
                    Dim TargetOffset As Long = -1
                    ' count defaults to 0, so without a tags list only the map is searched.
                    For k As Integer = 0 To count - 1
                        If TargetOffset = -1 And tags(k).Filename = Fields(5) And tags(k).TagType = Fields(3) Then TargetOffset = tags(k).MetaOffset
                    Next
                    If TargetOffset = -1 And FindTagIndex(Fields(3), Fields(5)) <> -1 Then TargetOffset = Map.Tags(FindTagIndex(Fields(3), Fields(5))).MetaOffset
                    ' When no tag matches, nothing is written and MaxY falls behind MinY.
                    If Not TargetOffset = -1 Then
                        Writer.Write(CType(Map.MapMagic + TargetOffset + CInt(Fields(2)), Integer))
                        Information.MaxY += 1
                    End If
                Case Else
                    ' Unknown row kinds are reported with one box per line and skipped. The seek
                    ' for them has already happened, but nothing is written.
                    MsgBox("There was a weird string in your metadata structure file: " & Fields(0) & vbCrLf & "Skipping line...", MsgBoxStyle.Exclamation, "Inject Metadata")
            End Select
            Fields = Split(Reader.ReadLine, "|")
        Loop
        Map.MapMagic = SavedMagic
        Writer.Close()
        Reader.Close()
        Writer = Nothing
        Reader = Nothing
        If showReport = True Then
            Dim Report As String = "Total Reflexives: " & Information.MinY.ToString & vbCrLf
            Report &= "Reflexives Fixed: " & Information.MaxY.ToString & vbCrLf
            Report &= "Total Tag References: " & Information.MinX.ToString & vbCrLf
            Report &= "Tag References Fixed: " & Information.MaxX.ToString & vbCrLf
            Report &= "Total String References: " & Information.MinZ.ToString & vbCrLf
            Report &= "String References Fixed: " & Information.MaxZ.ToString & vbCrLf & vbCrLf
            ' Any pair of counters that differ marks the run as incomplete.
            If Not (Information.MinY = Information.MaxY) Or Not (Information.MinZ = Information.MaxZ) Or Not (Information.MinX = Information.MaxX) Then
                Report &= "Not all inconsistancies could be fixed. Review the data and fix the problem manually."
                MsgBox(Report, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Inconsistancy Report")
            Else
                Report &= "Operation completed successfully."
                MsgBox(Report, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "Inconsistancy Report")
            End If
        End If
        Information = Nothing
    End Sub

    ''' <summary>
    ''' Applies each built tag's .meta.data rows at its new place. Their index entries are written
    ''' only afterwards, so positions and identifiers come from tags rather than Map.Tags.
    ''' </summary>
    Public Sub UpdateTagReferences(ByVal tags() As Functions.Functions.TagInfoStruct, ByVal count As Integer, Optional ByVal nullMissingRefs As Boolean = False, Optional ByVal buildStringReferences As Boolean = False)
        Dim i As Integer
        ' showReport is False, so the tags are patched without one message box each.
        For i = 0 To count - 1
            ' BuildID holds the .meta path; InjectMetadata closes the stream it is given.
            InjectMetadata(i, tags(i).BuildID & ".data", New FileStream(Map.MapFile, FileMode.Open), nullMissingRefs, False, tags, count, buildStringReferences)
        Next
    End Sub

    ''' <summary>
    ''' values, tagInfos and reflexives are ByRef because they grow here. tagInfos and reflexives
    ''' must already be arrays, even if empty, since their Length is read before they grow.
    ''' </summary>
    Public Sub ScanReflexives(ByVal tagIndex As Integer, ByRef values As String(), ByRef reader As BinaryReader, ByRef writer As BinaryWriter, ByRef dataWriter As StreamWriter, ByRef tagInfos() As Functions.Functions.TagInfoStruct, ByRef reflexives() As Functions.Functions.Reflexive)
        Dim j As Integer
        ' The loop bound is effectively open, and the real limit is checked on each pass against
        ' values.Length. Because values grows when a tag is appended, the words of appended tags
        ' are scanned too and their pointers followed in turn.
        For j = 0 To Integer.MaxValue - 1
            If j >= values.Length Then Exit For
            If IsInMapMagicRange(values(j)) = True Then
                Dim PointerOffset As Integer = CInt(values(j)) - Map.MapMagic
                Dim k As Integer
                ' A pointer is only followed when the word before it (0 for the first word) is
                ' at most 8192.
                If CInt(If(j >= 1, values(j - 1), 0)) <= 8192 Then
                    For k = 0 To Map.TagCount - 1
                        ' The pointer must fall strictly after a tag's start and before its end,
                        ' so a pointer to a tag's first byte matches no tag. The first tag that
                        ' holds it is used.
                        If PointerOffset - Map.Tags(k).MetaOffset < Map.Tags(k).MetaSize And PointerOffset - Map.Tags(k).MetaOffset > 0 Then
                            ' Each followed pointer adds one element to reflexives with only
                            ' Location set, as its byte offset in values.
                            ReDim Preserve reflexives(reflexives.Length)
                            reflexives(reflexives.Length - 1).Location = j * 4
                            Dim isNewTag As Boolean = True
                            Dim n As Integer
                            For n = 0 To tagInfos.Length - 1
                                ' A tag already in tagInfos, matched by filename and type, is not
                                ' copied again. The row points into its copy: the copy's offset in
                                ' values plus the pointer's distance from the original tag's
                                ' start, found through BuildID.
                                If tagInfos(n).Filename = Map.Tags(k).Filename And tagInfos(n).TagType = Map.Tags(k).TagType Then
                                    dataWriter.WriteLine("Reflexive|" & CStr(j * 4) & "|" & tagInfos(n).MetaOffset + (PointerOffset - Map.Tags(CInt(tagInfos(n).BuildID)).MetaOffset))
                                    isNewTag = False
                                    Exit For
                                End If
                            Next n
                            If isNewTag = False Then
                                Exit For
                            Else
                                ' Otherwise the whole tag goes at the current end of values, and
                                ' the pointer keeps its distance from the tag's start. For example,
                                ' 50 words puts the tag at byte offset 200.
                                dataWriter.WriteLine("Reflexive|" & CStr(j * 4) & "|" & CStr(values.Length * 4 + (PointerOffset - Map.Tags(k).MetaOffset)))
                                ReDim Preserve tagInfos(tagInfos.Length)
                                tagInfos(tagInfos.Length - 1).MetaOffset = values.Length * 4
                                tagInfos(tagInfos.Length - 1).MetaSize = Map.Tags(k).MetaSize
                                tagInfos(tagInfos.Length - 1).Filename = Map.Tags(k).Filename
                                tagInfos(tagInfos.Length - 1).TagType = Map.Tags(k).TagType
                                ' BuildID keeps the map index of the source tag, so later matches
                                ' can reach its original MetaOffset.
                                tagInfos(tagInfos.Length - 1).BuildID = k
                                Dim TagSize As Integer = CInt(Map.Tags(k).MetaSize)
                                Dim m() As String
                                ReadStringArray(Map.Tags(k).MetaOffset, TagSize / 4, m, reader)
                                ' values becomes itself followed by the tag's words, so the scan
                                ' will reach them.
                                values = ConcatStringArrays(values, m)
                                m = Nothing
                                'A new reflexive has been created so you don't really need to déjà vu!
                                Exit For 'Doot! >_<
                            End If
                        End If
                    Next k
                End If
            End If
        Next j
    End Sub
#End Region

End Class
