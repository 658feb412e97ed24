Imports System.IO
Imports System.Xml.Serialization
Imports Functions.Functions

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every change of the size box and writes the number into the map as the Int32 four
    ''' bytes into the current BSP's &amp;H44-byte record; e.g. _currentBspIndex 2 writes at
    ''' BspOffset + 4 + 136 = BspOffset + 140. Map.Bsp is updated to match, so the in-memory copy
    ''' stays in step with the file.
    ''' </summary>
    Private Sub SaveBspSize(ByVal sender As Object, ByVal e As EventArgs) Handles txtBspSize.TextChanged
        ' Text that is no number yet, e.g. a cleared box, writes nothing.
        If Not IsNumeric(GetBspSizeTextBox().Text) Then Exit Sub

        Using writer As New BinaryWriter(New FileStream(Map.MapFile, FileMode.Open))

            writer.BaseStream.Seek(Map.BspOffset + 4 + (_currentBspIndex * &H44), SeekOrigin.Begin)
            ' IsNumeric accepts decimals, and CInt rounds them (e.g. "12.5" becomes 12); a value
            ' above Int32 range throws OverflowException.
            writer.Write(CInt(GetBspSizeTextBox().Text))

            Map.Bsp(_currentBspIndex).Size = GetBspSizeTextBox().Text

        End Using

    End Sub

    ''' <summary>
    ''' Same &amp;H44-byte record as SaveBspSize but the field at offset 0. The box holds bare hex
    ''' digits, so "&amp;h" is prepended for both IsNumeric and CInt; e.g. "1A00" becomes &amp;H1A00
    ''' = 6656, and index 1 writes it at BspOffset + &amp;H44.
    ''' </summary>
    Private Sub SaveBspOffset(ByVal sender As Object, ByVal e As EventArgs) Handles txtBspOffset.TextChanged
        If Not IsNumeric("&h" & GetBspOffsetTextBox().Text) Then Exit Sub

        Dim writer As New BinaryWriter(New FileStream(Map.MapFile, FileMode.Open))

        writer.BaseStream.Seek(Map.BspOffset + (_currentBspIndex * &H44), SeekOrigin.Begin)
        writer.Write(CInt("&h" & GetBspOffsetTextBox().Text))

        Map.Bsp(_currentBspIndex).Offset = CInt("&h" & GetBspOffsetTextBox().Text)

        ' Closing the BinaryWriter also closes the FileStream it wraps, releasing the file for the
        ' next edit.
        writer.Close()
        writer = Nothing

    End Sub

    ''' <summary>
    ''' Hands the picked .meta file to WriteMetadataToMap for the selected tag. Only on success does
    ''' it open the companion file named after the .meta plus ".data" (e.g. sky.meta.data), read its
    ''' first two '|'-separated lines, and measure the .meta length.
    ''' </summary>
    Private Sub InjectMetadata(ByVal sender As Object, ByVal e As EventArgs) Handles btnInjectBsp.Click

        GetOpenDialog().Title = "Select the file to inject."
        GetOpenDialog().Filter = "Binary Metadata|*.meta|All Files|*.*"
        GetOpenDialog().FileName = "*.meta"

        If GetOpenDialog().ShowDialog = Windows.Forms.DialogResult.OK Then

            Dim succeeded As Boolean
            succeeded = WriteMetadataToMap(SelectedTagIndex, GetOpenDialog().FileName, False)

            If succeeded = True Then

                Dim dataReader As StreamReader
                ' The companion file must exist; if it doesn't, this constructor throws after the
                ' metadata has already been written to the map.
                dataReader = New StreamReader(GetOpenDialog().FileName & ".data")

                Dim firstLine As String() = Split(dataReader.ReadLine, "|")
                Dim secondLine As String() = Split(dataReader.ReadLine, "|")

                dataReader.Close()
                dataReader = Nothing

                Dim metaFile As FileStream
                metaFile = New FileStream(GetOpenDialog().FileName, FileMode.Open)

                Dim metaSize As Integer
                metaSize = CInt(metaFile.Length)

                metaFile.Close()
                metaFile = Nothing

                ' The BSP size box is set to the injected size, which is the full length of the .meta
                ' file in bytes.
                GetBspSizeTextBox().Text = metaSize
                ' When the text actually changes, the assignment above raises TextChanged, so
                ' SaveBspSize has already written metaSize into the current BSP record before this
                ' reload.
                ReloadMetadata()

                MsgBox("Complete.", MsgBoxStyle.OKOnly + _
                                    MsgBoxStyle.Information + _
                                    MsgBoxStyle.ApplicationModal, "Inject Metadata")

            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds one label and one text box per entry of the Plugins array filled by LoadTagPlugins,
    ''' so count must not exceed the entries loaded there. ReDim to count leaves one spare slot;
    ''' e.g. count 3 gives indexes 0 to 3 with only 0 to 2 filled.
    ''' </summary>
    Private Sub CreatePluginControls(ByVal count As Integer)

        ReDim _pluginLabels(count)
        ReDim _pluginTextBoxes(count)

        For index As Integer = 0 To count - 1

            _pluginLabels(index) = New Label
            _pluginLabels(index).BorderStyle = BorderStyle.FixedSingle
            ' Rows are 26 pixels apart from y 28, and each box sits 2 pixels lower than its label;
            ' e.g. index 3 puts the label at y 106 and the box at y 108.
            _pluginLabels(index).Location = New Point(4, 28 + (26 * index))
            _pluginLabels(index).Name = "lblPlugin" & (index + 1).ToString
            _pluginLabels(index).Size = New Size(248, 24)
            _pluginLabels(index).TabIndex = 0
            ' Both controls carry the plugin title in Tag; the label shows path and group, e.g.
            ' "Scale (Float)".
            _pluginLabels(index).Tag = Plugins(index).Title
            _pluginLabels(index).Text = Plugins(index).Path & " (" & Plugins(index).Group & ")"
            _pluginLabels(index).TextAlign = ContentAlignment.MiddleLeft
            GetMetaEditorXPander().Controls.Add(_pluginLabels(index))
            ' BringToFront puts each new control on top of the expander's z-order so it isn't
            ' hidden behind existing controls.
            _pluginLabels(index).BringToFront()

            _pluginTextBoxes(index) = New TextBox
            _pluginTextBoxes(index).BackColor = SystemColors.Control
            _pluginTextBoxes(index).BorderStyle = BorderStyle.FixedSingle
            _pluginTextBoxes(index).Location = New Point(260, 30 + (26 * index))
            _pluginTextBoxes(index).MaxLength = 32
            _pluginTextBoxes(index).Name = "txtPlugin" & (index + 1).ToString
            _pluginTextBoxes(index).Size = New Size(80, 20)
            _pluginTextBoxes(index).TabIndex = 1
            _pluginTextBoxes(index).Tag = Plugins(index).Title
            ' MaxLength limits typing only; a Payload assigned here from code is not cut to 32
            ' characters.
            _pluginTextBoxes(index).Text = Plugins(index).Payload
            GetMetaEditorXPander().Controls.Add(_pluginTextBoxes(index))
            _pluginTextBoxes(index).BringToFront()

        Next

    End Sub

    ''' <summary>
    ''' Reads Plugins\&lt;tag type&gt;.txt beside the executable, one value per line as
    ''' Group|Path|Title|Offset, reads each value from the map at the tag's MetaOffset plus Offset,
    ''' then builds the editor controls.
    ''' </summary>
    Public Sub LoadTagPlugins(ByVal tagIndex As Integer)

        ' Must run before PluginCount is reset below, because ClearPluginControls removes as many
        ' controls as the old PluginCount says.
        ClearPluginControls()

        Dim reader As BinaryReader
        Dim stream As FileStream

        Dim pluginReader As StreamReader
        pluginReader = New StreamReader(Application.StartupPath & "\Plugins\" & Map.Tags(tagIndex).TagType & ".txt")

        stream = New FileStream(Map.MapFile, FileMode.Open)
        reader = New BinaryReader(stream)
        PluginCount = 0

        Dim fields As String()
        ' The Visual Basic Split of the Nothing that ReadLine returns at end of file gives one
        ' empty string, so the loop ends at end of file or at the first line whose group field is
        ' empty.
        fields = Split(pluginReader.ReadLine, "|")

        Do While fields(0) <> ""

            PluginCount += 1

            ' Grows by one per line while keeping earlier entries; as in CreatePluginControls the
            ' array holds one slot more than PluginCount.
            ReDim Preserve Plugins(PluginCount)

            Plugins(PluginCount - 1).Group = fields(0)
            Plugins(PluginCount - 1).Path = fields(1)
            Plugins(PluginCount - 1).Title = fields(2)
            ' CInt throws on a non-numeric fourth field, and a line with fewer than four fields
            ' throws IndexOutOfRangeException.
            Plugins(PluginCount - 1).Offset = CInt(fields(3))

            ' The fourth field is a byte offset from the tag's meta, e.g. MetaOffset &H1000 with
            ' field 12 reads at &H100C. It is kept in Offset for the save.
            reader.BaseStream.Seek(Map.Tags(tagIndex).MetaOffset + CInt(fields(3)), SeekOrigin.Begin)

            ' Group picks what is read: Float 4 bytes, Short 2, Integer 4, Long 8, and String uses
            ' ReadString, which expects a 7-bit-encoded length prefix. Any other group leaves that
            ' entry's Payload unset.
            Select Case Plugins(PluginCount - 1).Group

                Case "Float"
                    Plugins(PluginCount - 1).Payload = reader.ReadSingle

                Case "Short"
                    Plugins(PluginCount - 1).Payload = reader.ReadInt16

                Case "Integer"
                    Plugins(PluginCount - 1).Payload = reader.ReadInt32

                Case "Long"
                    Plugins(PluginCount - 1).Payload = reader.ReadInt64

                Case "String"
                    Plugins(PluginCount - 1).Payload = reader.ReadString

            End Select

            fields = Split(pluginReader.ReadLine, "|")

        Loop

        ' Built before the files close; by now Plugins and PluginCount describe the new set only.
        CreatePluginControls(PluginCount)

        pluginReader.Close()
        reader.Close()
        stream.Close()

        reader = Nothing
        stream = Nothing
        pluginReader = Nothing

    End Sub

    ''' <summary>
    ''' Removes the current label and box pairs from the expander and drops both arrays. It relies
    ''' on PluginCount still describing those arrays and does nothing when no set has been built.
    ''' </summary>
    Public Sub ClearPluginControls()

        If _pluginTextBoxes Is Nothing = False Then

            For index As Integer = 0 To PluginCount - 1

                GetMetaEditorXPander().Controls.Remove(_pluginLabels(index))
                GetMetaEditorXPander().Controls.Remove(_pluginTextBoxes(index))

            Next

            _pluginLabels = Nothing
            _pluginTextBoxes = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Writes each box back where LoadTagPlugins read it, the MetaOffset of tagIndex plus the
    ''' plugin's Offset, converted by group, so tagIndex should be the tag whose plugins are loaded.
    ''' A box that doesn't convert (e.g. "abc" under Float) throws InvalidCastException with earlier
    ''' values already written.
    ''' </summary>
    Public Sub SavePluginValues(ByVal tagIndex As Integer)

        Dim stream As FileStream
        Dim writer As BinaryWriter

        stream = New FileStream(Map.MapFile, FileMode.Open)
        writer = New BinaryWriter(stream)

        For index As Integer = 0 To PluginCount - 1

            writer.BaseStream.Seek(Map.Tags(tagIndex).MetaOffset + Plugins(index).Offset, SeekOrigin.Begin)

            Select Case Plugins(index).Group

                Case "Float"
                    writer.Write(CSng(_pluginTextBoxes(index).Text))

                Case "Short"
                    writer.Write(CShort(_pluginTextBoxes(index).Text))

                Case "Integer"
                    writer.Write(CInt(_pluginTextBoxes(index).Text))

                Case "Long"
                    writer.Write(CLng(_pluginTextBoxes(index).Text))

                Case "String"
                    ' Write(String) puts a length prefix before the text, matching the ReadString
                    ' used on load.
                    writer.Write(_pluginTextBoxes(index).Text)

            End Select

        Next

        writer.Close()
        stream.Close()

        writer = Nothing
        stream = Nothing

    End Sub

    ''' <summary>
    ''' Reverse of SaveStructuralData: for each bitm, snd!, jmad and mode tag it finds the saved
    ''' entry with the same filename and type, reloads that tag's structure, and writes each saved
    ''' value at the position the loader reports. Tags with no entry are listed in a ListForm shown
    ''' at the end.
    ''' </summary>
    Public Sub LoadStructuralData(ByVal fileName As String)

        Dim writer As BinaryWriter

        Dim reader As StreamReader
        reader = New StreamReader(fileName)

        Dim serializer As XmlSerializer
        serializer = New XmlSerializer(GetType(ScriptEntry()))

       'Referenced file[s].
        Dim fileCount As Integer = Nothing
        Dim entryIndex As Integer = Nothing

        Dim unreferencedList As ListForm
        unreferencedList = New ListForm

        Dim targetIndex As Integer = Nothing

        Dim entries() As ScriptEntry             'Array of referenced data (Currently read from .xml).

        ' XmlSerializer throws InvalidOperationException if the file isn't a serialized
        ' ScriptEntry array.
        entries = CType(serializer.Deserialize(reader), ScriptEntry())

        For tagNumber As Integer = 0 To Map.TagCount - 1

            Select Case Map.Tags(tagNumber).TagType

                Case "bitm"

                    ' Matching uses filename and type together, so two tags sharing a filename but
                    ' of different types find separate entries.
                    entryIndex = FindTagIndex(entries, Map.Tags(tagNumber).Filename, Map.Tags(tagNumber).TagType)

                    If entryIndex = -1 Then

                        unreferencedList.ListTree.Nodes.Add(Map.Tags(tagNumber).TagType & " -- " & Map.Tags(tagNumber).Filename)

                    Else

                        targetIndex = FindTagIndex(entries(entryIndex).Source, entries(entryIndex).Name)
                        ' The loader runs before the writer opens because it fills Bitmaps, whose
                        ' counts and DataPositions drive the writes below.
                        LoadBitmaps(targetIndex, False)

                        writer = New BinaryWriter(New FileStream(Map.MapFile, FileMode.Open))

                        For entry As Integer = 0 To Bitmaps.Header.Count - 1
                            For item As Integer = 0 To Bitmaps.Entries(entry).Columns - 1

                                writer.BaseStream.Seek(Bitmaps.Entries(entry).Indexes.DataPositions(item), SeekOrigin.Begin)
                                ' Adding Integer.MinValue sets the top bit of a non-negative saved
                                ' value, e.g. 4096 is written as &H80001000 (-2147479552). The
                                ' saved rows must hold at least as many values as the reloaded
                                ' structure, or indexing throws.
                                writer.Write(entries(entryIndex).Indexes(entry)(item) + Integer.MinValue)

                            Next
                        Next

                        writer.Close()
                        writer = Nothing

                    End If

                Case "snd!"

                    entryIndex = FindTagIndex(entries, Map.Tags(tagNumber).Filename, Map.Tags(tagNumber).TagType)

                    If entryIndex = -1 Then

                        unreferencedList.ListTree.Nodes.Add(Map.Tags(tagNumber).TagType & " -- " & Map.Tags(tagNumber).Filename)

                    Else

                        targetIndex = FindTagIndex(entries(entryIndex).Source, entries(entryIndex).Name)

                        LoadMapInfo(targetIndex, True)

                        writer = New BinaryWriter(New FileStream(Map.MapFile, FileMode.Open))

                        ' The count comes from CurrentTagInfo as filled by LoadMapInfo just above;
                        ' the other three types keep their values in the single row Indexes(0).
                        For item As Integer = 0 To CurrentTagInfo.Range.Max - 1

                            writer.BaseStream.Seek(CurrentTagInfo.Range.Values(item), SeekOrigin.Begin)
                            writer.Write(entries(entryIndex).Indexes(0)(item) + Integer.MinValue)

                        Next

                        writer.Close()
                        writer = Nothing

                    End If

                Case "jmad"

                    entryIndex = FindTagIndex(entries, Map.Tags(tagNumber).Filename, Map.Tags(tagNumber).TagType)

                    If entryIndex = -1 Then

                        unreferencedList.ListTree.Nodes.Add(Map.Tags(tagNumber).TagType & " -- " & Map.Tags(tagNumber).Filename)

                    Else

                        targetIndex = FindTagIndex(entries(entryIndex).Source, entries(entryIndex).Name)
                        LoadAnimationTable(targetIndex)

                        writer = New BinaryWriter(New FileStream(Map.MapFile, FileMode.Open))

                        ' Header.Count of the table LoadAnimationTable just filled sets how many
                        ' saved values are written.
                        For item As Integer = 0 To _animationCollection.Header.Count - 1

                            writer.BaseStream.Seek(_animationCollection.Surfaces(item).OffsetPosition, SeekOrigin.Begin)
                            writer.Write(entries(entryIndex).Indexes(0)(item) + Integer.MinValue)

                        Next

                        writer.Close()
                        writer = Nothing

                    End If

                Case "mode"

                    entryIndex = FindTagIndex(entries, Map.Tags(tagNumber).Filename, Map.Tags(tagNumber).TagType)

                    If entryIndex = -1 Then

                        unreferencedList.ListTree.Nodes.Add(Map.Tags(tagNumber).TagType & " -- " & Map.Tags(tagNumber).Filename)

                    Else

                        targetIndex = FindTagIndex(entries(entryIndex).Source, entries(entryIndex).Name)
                        LoadModelTable(targetIndex)

                        writer = New BinaryWriter(New FileStream(Map.MapFile, FileMode.Open))

                        ' Header.Count of the table LoadModelTable just filled sets how many saved
                        ' values are written.
                        For item As Integer = 0 To CurrentMetaInfo.Header.Count - 1

                            writer.BaseStream.Seek(CurrentMetaInfo.Images(item).OffsetPosition, SeekOrigin.Begin)
                            writer.Write(entries(entryIndex).Indexes(0)(item) + Integer.MinValue)

                        Next

                        writer.Close()
                        writer = Nothing

                    End If

            End Select

        Next

        unreferencedList.Text = "UnReReferenced Files (These will fuck your map. (In the ass. (Without lube. (Every single one.))))"
        ' Shown modally after all writes are done, even when every tag was matched and the list is
        ' empty.
        unreferencedList.ShowDialog()

        unreferencedList = Nothing
        serializer = Nothing
        reader.Close()
        reader = Nothing

    End Sub

    ''' <summary>
    ''' Loads each bitm, snd!, jmad and mode tag's structure and records its offsets under the tag's
    ''' filename and type, then serializes the array to fileName. Entries marked "External Main
    ''' Menu" (bitm, snd!) or whose first element is ElementKind.Extended (jmad, mode) are skipped,
    ''' so LoadStructuralData later lists those tags as unmatched.
    ''' </summary>
    Public Sub SaveStructuralData(ByVal fileName As String)

       'Number of entries written.
        Dim count As Integer

        Dim serializer As XmlSerializer
        Dim entries() As ScriptEntry

        Dim writer As StreamWriter
        ' False overwrites any existing file; Encoding.Default is the system ANSI code page.
        writer = New StreamWriter(fileName, False, System.Text.Encoding.Default)

        serializer = New XmlSerializer(GetType(ScriptEntry()))

        For tagNumber As Integer = 0 To Map.TagCount - 1

            Select Case Map.Tags(tagNumber).TagType

                Case "bitm"
                    LoadBitmaps(tagNumber, False)

                    ' Only the first name of the first bitmap entry decides whether the tag is
                    ' kept.
                    If Bitmaps.Entries(0).Names(0) <> "External Main Menu" Then

                       'Resize the array and stick some values in it.
                        ReDim Preserve entries(count)
                        entries(count).Name = Map.Tags(tagNumber).Filename
                        entries(count).Source = Map.Tags(tagNumber).TagType
                        ' bitm keeps one row per section, each as long as that section's Columns;
                        ' e.g. sections of 3 and 5 columns give a jagged array with rows of 3 and
                        ' 5 values.
                        ReDim entries(count).Indexes(Bitmaps.Header.Count - 1)

                        For sectionIndex As Integer = 0 To Bitmaps.Header.Count - 1

                            Dim values() As Integer
                            ReDim values(Bitmaps.Entries(sectionIndex).Columns - 1)
                            entries(count).Indexes(sectionIndex) = values

                            For valueIndex As Short = 0 To Bitmaps.Entries(sectionIndex).Columns - 1
                                ' The Offsets values are stored here, and LoadStructuralData
                                ' writes them back at the matching DataPositions.
                                entries(count).Indexes(sectionIndex)(valueIndex) = CInt(Bitmaps.Entries(sectionIndex).Offsets(valueIndex))
                            Next

                        Next

                       'Increase the total.
                        count += 1

                    End If

                Case "snd!"
                    LoadMapInfo(tagNumber, False)

                    If CurrentTagInfo.Part.Material <> "External Main Menu" Then

                        ReDim Preserve entries(count)
                        entries(count).Name = Map.Tags(tagNumber).Filename
                        entries(count).Source = Map.Tags(tagNumber).TagType

                        ' snd!, jmad and mode each store a single row, Indexes(0).
                        ReDim entries(count).Indexes(0)

                        Dim values() As Integer
                        ReDim values(CurrentTagInfo.Range.Max - 1)
                        entries(count).Indexes(0) = values

                        For valueIndex As Short = 0 To CurrentTagInfo.Range.Max - 1
                            entries(count).Indexes(0)(valueIndex) = CInt(CurrentTagInfo.Part.Offsets(valueIndex))
                        Next

                        count += 1

                    End If

                Case "jmad"
                    LoadAnimationTable(tagNumber)

                   'No anim data?
                    If _animationCollection.Surfaces Is Nothing = False Then

                       'No nodes?
                        If _animationCollection.Surfaces.Length <> 0 Then

                           'Original node.
                            If _animationCollection.Surfaces(0).Format <> ElementKind.Extended Then

                                ReDim Preserve entries(count)
                                entries(count).Name = Map.Tags(tagNumber).Filename
                                entries(count).Source = Map.Tags(tagNumber).TagType

                                ReDim entries(count).Indexes(0)

                                Dim values() As Integer
                                ReDim values(_animationCollection.Header.Count - 1)
                                entries(count).Indexes(0) = values

                                For valueIndex As Short = 0 To _animationCollection.Header.Count - 1
                                    ' Header.Count, not Surfaces.Length, sets how many offsets are
                                    ' copied.
                                    entries(count).Indexes(0)(valueIndex) = CInt(_animationCollection.Surfaces(valueIndex).Offset)
                                Next

                                count += 1

                            End If

                        End If

                    End If

                Case "mode"
                    LoadModelTable(tagNumber)

                    If CurrentMetaInfo.Images Is Nothing = False Then
                        ' Only the first image's Format decides whether the model is kept.
                        If CurrentMetaInfo.Images(0).Format <> ElementKind.Extended Then

                            ReDim Preserve entries(count)
                            entries(count).Name = Map.Tags(tagNumber).Filename
                            entries(count).Source = Map.Tags(tagNumber).TagType

                            ReDim entries(count).Indexes(0)

                            Dim values() As Integer
                            ReDim values(CurrentMetaInfo.Header.Count - 1)
                            entries(count).Indexes(0) = values

                            For valueIndex As Short = 0 To CurrentMetaInfo.Header.Count - 1
                                entries(count).Indexes(0)(valueIndex) = CInt(CurrentMetaInfo.Images(valueIndex).RawOffset)
                            Next

                            count += 1

                        End If
                    End If

            End Select

        Next

        ' If no tag qualified, entries is still Nothing when serialized.
        serializer.Serialize(writer, entries)
        writer.Close()
        writer = Nothing

    End Sub

    ''' <summary>
    ''' Proposes the map title plus .xml, e.g. a map titled lockout offers lockout.xml; loading runs
    ''' only on OK.
    ''' </summary>
    Private Sub OnLoadStructuralDataClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuReReference.Click

        GetOpenDialog().FileName = Map.Title & ".xml"
        GetOpenDialog().Filter = "Xml Document (*.xml)|*.xml|All Files (*.*)|*.*"
        GetOpenDialog().Title = "Load Structural Data"

        If GetOpenDialog().ShowDialog = Windows.Forms.DialogResult.OK Then LoadStructuralData(GetOpenDialog().FileName)

    End Sub

    ''' <summary>
    ''' Same default name as loading, so a saved file is offered again on load; saving runs only on
    ''' OK.
    ''' </summary>
    Private Sub OnSaveStructuralDataClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExportStructureXml.Click

        GetSaveDialog().FileName = Map.Title & ".xml"
        GetSaveDialog().Filter = "Xml Document (*.xml)|*.xml|All Files (*.*)|*.*"
        GetSaveDialog().Title = "Save Structural Data"

        If GetSaveDialog().ShowDialog = Windows.Forms.DialogResult.OK Then SaveStructuralData(GetSaveDialog().FileName)

    End Sub

    ''' <summary>
    ''' Linear search where the first entry matching both name and source wins, so a later duplicate
    ''' in the XML is never used.
    ''' </summary>
    Private Function FindTagIndex(ByRef entries() As ScriptEntry, ByVal name As String, ByVal source As String) As Integer

       'Find the array index whose name and type match that referenced file.
        For index As Integer = 0 To entries.Length - 1

            If entries(index).Name = name And entries(index).Source = source Then Return index

        Next

       'Not in the array, tag was UnReReferenced.
        Return -1

    End Function

   'Try to build a tag and insert it back into the map.
    Private Sub OnBuildTagsClick(ByVal sender As Object, ByVal e As EventArgs) Handles lblRandomBox.Click

        ' With the recursive box ticked the file goes to BuildReferences and the success message
        ' shows whenever that call returns; otherwise the single file goes to InsertTag.
        If GetRecursiveCheckBox().Checked = True Then

            GetOpenDialog().FileName = "*.meta"
            GetOpenDialog().Filter = "Binary Metadata (*.meta)|*.meta|All Files (*.*)|*.*"
            GetOpenDialog().Title = "Select the tag to build."

            If GetOpenDialog().ShowDialog = Windows.Forms.DialogResult.OK Then

                BuildReferences(GetOpenDialog().FileName)
                MsgBox("Successfully built those tags!", MsgBoxStyle.Information, "Recursive Builder")

            End If

        Else        'Not recursive.

            GetOpenDialog().FileName = "*.meta"
            GetOpenDialog().Filter = "Binary Metadata (*.meta)|*.meta|All Files (*.*)|*.*"
            GetOpenDialog().Title = "Select the tag to build."

            If GetOpenDialog().ShowDialog = Windows.Forms.DialogResult.OK Then InsertTag(GetOpenDialog().FileName, True)

        End If

    End Sub

    ''' <summary>
    ''' IsStringTableShifted keeps the shift to one run; after shifting, the map is reloaded so Map
    ''' offsets reflect the moved tables, and the menu item is hidden.
    ''' </summary>
    Private Sub OnShiftStringsClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuShiftStrings.Click

        If IsStringTableShifted() = False Then        'Shift strings?

            ShiftStringTable()
            LoadMap(Map.MapFile, False)
            GetMenuShiftStrings().Visible = False

        Else

            MsgBox("It appears as though this maps string table was already shifted.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Shifty!")

        End If

    End Sub

    ''' <summary>
    ''' Rewrites one 16-byte tag index entry at info.IndexOffset: four type characters, then the
    ''' identifier, meta offset and meta size as Int32. The stored offset is MetaOffset plus
    ''' Map.MapMagic, e.g. MetaOffset &amp;H3000 with magic M stores M + &amp;H3000.
    ''' </summary>
    Public Sub WriteTagInfo(ByRef info As TagInfoStruct)

       'IO.
        Dim stream As FileStream
        Dim writer As BinaryWriter

        stream = New FileStream(Map.MapFile, FileMode.Open)
        writer = New BinaryWriter(stream)

        writer.BaseStream.Seek(info.IndexOffset, SeekOrigin.Begin)

        Dim charIndex As Short

        charIndex = 0
        Do
            ' Characters go out last to first, so a type of "bitm" is stored as m, t, i, b; each
            ' ASCII character is one byte under BinaryWriter's default UTF-8 encoding.
            writer.Write(info.TagType(3 - charIndex))
            charIndex += 1
        Loop While charIndex <= 3

       'Id.
        writer.Write(CInt(info.Identifier))

       'Offsets.
        writer.Write(CInt(info.MetaOffset + Map.MapMagic))

        writer.Write(CInt(info.MetaSize))

        writer.Close()
        stream.Close()

        writer = Nothing
        stream = Nothing

    End Sub

   'Shift strings UP.
    Public Sub ShiftStringTable()

       'Length of string table AND script names.
        Dim stringTableLength As Integer = Nothing

       'Grab length of string table.
        For tagIndex As Integer = 0 To Map.TagCount - 1

            ' Each filename counts its length plus one terminating null; e.g. names of 10, 12 and
            ' 7 characters give 32 bytes before alignment.
            stringTableLength += Map.Tags(tagIndex).Filename.Length + 1

        Next

       'Round up to the aligned length.
        stringTableLength = AlignTo2048(stringTableLength)

       'IO.
        Dim stream As FileStream
        Dim reader As BinaryReader
        Dim writer As BinaryWriter

        Dim buffer() As Byte

        ' Reader and writer share one FileStream and so one position; each read is finished before
        ' the seek for the next write.
        stream = New FileStream(Map.MapFile, FileMode.Open)
        reader = New BinaryReader(stream)
        writer = New BinaryWriter(stream)

       'Read in STR#'s and insert at end of file.
        reader.BaseStream.Seek(Map.StringOffset, SeekOrigin.Begin)

       'Pre-dump string table bytes to memory.
        buffer = reader.ReadBytes(stringTableLength)

        ' The copy is appended at Map.EndOfFile, the end recorded when the map was loaded; the
        ' original table is left where it was.
        writer.BaseStream.Seek(Map.EndOfFile, SeekOrigin.Begin)
        writer.Write(buffer)

        buffer = Nothing

       'Grab length of script names.
        Dim scriptNamesLength As Integer = Nothing
        ' This seek sets where the script-name read below starts; the length loop in between
        ' doesn't move the stream.
        reader.BaseStream.Seek(Map.ScriptRefOffset, SeekOrigin.Begin)

        For scriptIndex As Integer = 0 To Map.ScriptRefCount - 1

            Try
                scriptNamesLength += Map.Scripts(scriptIndex).Length + 1
            Catch : scriptNamesLength += 1        'On exception we have a blank script, only increase by 1 byte for the null.
            End Try

        Next

        scriptNamesLength = AlignTo2048(scriptNamesLength)

       'Pre-dump script ref bytes to memory.
        buffer = reader.ReadBytes(scriptNamesLength)

        ' Script names follow the aligned string-table copy, so the two copies sit back to back.
        writer.BaseStream.Seek(Map.EndOfFile + stringTableLength, SeekOrigin.Begin)
        writer.Write(buffer)

        buffer = Nothing

        ' Three header fields are repointed: offset 8 gets the end after both copies, 708 the new
        ' string-table start, 368 the new script-name start. E.g. EndOfFile &H100000 with 10240
        ' and 2048 aligned bytes writes &H103000, &H100000 and &H102800.
        writer.BaseStream.Seek(8, SeekOrigin.Begin)
        writer.Write(Map.EndOfFile + stringTableLength + scriptNamesLength)

        writer.BaseStream.Seek(708, SeekOrigin.Begin)
        writer.Write(Map.EndOfFile)

        writer.BaseStream.Seek(368, SeekOrigin.Begin)
        writer.Write(Map.EndOfFile + stringTableLength)

        reader.Close()
        writer.Close()
        stream.Close()

        reader = Nothing
        writer = Nothing
        stream = Nothing

        ' Runs after the stream is closed because AdjustInt32AtOffset takes the file path; both
        ' fields at 24 and 28 are given the total appended length.
        AdjustInt32AtOffset(Map.MapFile, 24, stringTableLength + scriptNamesLength)
        AdjustInt32AtOffset(Map.MapFile, 28, stringTableLength + scriptNamesLength)

        Dim padding() As Byte
        ' ReDim padding(4) makes a five-byte zero array, passed to AppendBytesAligned with True.
        ReDim padding(4)
        AppendBytesAligned(Map.MapFile, padding, True)
        padding = Nothing

    End Sub

    ''' <summary>
    ''' Makes sure a Data folder exists beside the executable, then exports the last tag (index
    ''' TagCount - 1) through ExportTagData into a fixed .meta file there, using a reader opened on
    ''' the map just for this call.
    ''' </summary>
    Public Sub BackupTagData()

       'Create the stock data folder if it doesn't exist already.
        If Directory.Exists(Application.StartupPath & "\Data") = False Then Directory.CreateDirectory(Application.StartupPath & "\Data")

       'IO.
        Dim reader As BinaryReader
        Dim stream As FileStream

        stream = New FileStream(Map.MapFile, FileMode.Open)
        reader = New BinaryReader(stream)

        ExportTagData(Map.TagCount - 1, Application.StartupPath & "\Data\Coconuts.meta", reader, False)

        reader.Close()
        stream.Close()

        reader = Nothing
        stream = Nothing

    End Sub

    Public Function IsStringTableShifted() As Boolean

        ' True when tag 0's MetaOffset lies below its FilenameOffset; Tags(0) must exist, so a map
        ' with no tags throws here.
        If Map.Tags(0).MetaOffset < Map.Tags(0).FilenameOffset Then Return True Else Return False

    End Function

End Class
