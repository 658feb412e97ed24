' Backs the main form's file menu, raw map-file patching helpers and the raw data pane, where the
' controls shown depend on the selected tag's type. Recent-file entries are rebuilt from a table
' whose first column is both the menu text and the path that OpenRecentFile loads. The patching
' helpers open the map file by name, read a value or the tail of the file, close it, then reopen
' it to write, so each call stands alone and callers need no open streams. Tree selection handlers
' store SelectedChunk, SelectedParentTag and ChunkNumber, and the export and inject buttons read
' them later, so a node must be selected first. Most buttons show a save or open dialog with a
' name built from the tag's file name, then pass the chosen path to an export or inject routine.
Imports System.Console
Imports System.Math
Imports System.Drawing.Color
Imports System.IO
Imports System.IO.FileStream
Imports System.IO.BinaryReader
Imports System.IO.BinaryWriter
Imports System.IO.SeekOrigin
Imports System.IO.FileMode
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Threading.Thread
Imports System.ComponentModel.LicenseProviderAttribute
Imports Microsoft.DirectX
Imports Microsoft.Directx.Direct3d
Imports Microsoft.DirectX.Direct3DX
Imports Microsoft.DirectX.DirectInput
Imports System.Runtime.InteropServices.Marshal
Imports System.IO.Directory
Imports System.Globalization.CultureInfo
Imports System.IO.Path
Imports TD.Eyefinder

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Variables"
#End Region

    ''' <summary>
    ''' Rebuilds the File menu each time: open, close and first separator, then one item per recent
    ''' file in table order, then the separator and exit. Because the items are new objects on every
    ''' rebuild, each gets its Click handler exactly once.
    ''' </summary>
    Private Sub RebuildRecentFilesMenu()

        Dim recentTable As DataTable = RecentFiles.GetRecentFilesList
        GetMenuSeparator.Visible = True

        ' With an empty table this becomes ReDim (0 To -1), an empty array, so no recent entries
        ' are added.
        ReDim Preserve RecentMenuItems(0 To recentTable.Rows.Count - 1)

        For i As Integer = 0 To recentTable.Rows.Count - 1
            RecentMenuItems(i) = New MenuItem
            RecentMenuItems(i).Index = i
            ' The first column of the row is the file path; OpenRecentFile uses this text directly
            ' as the path to load.
            RecentMenuItems(i).Text = recentTable.Rows(i).Item(0)
        Next
        GetFileMenu.Index = 0
        ' Clearing first keeps a rebuild from stacking old recent entries under the new ones.
        GetFileMenu.MenuItems.Clear()
        GetFileMenu.MenuItems.AddRange(New MenuItem() {GetMenuOpenFile, GetMenuClose, GetMenuFirstSeparator})

        For i As Integer = 0 To RecentMenuItems.Length - 1
            GetFileMenu.MenuItems.Add(RecentMenuItems(i))
            AddHandler RecentMenuItems(i).Click, AddressOf OpenRecentFile
        Next
        GetFileMenu.MenuItems.AddRange(New MenuItem() {GetMenuSeparator, GetMenuExit})

    End Sub

    ''' <summary>
    ''' Loads the map whose path is the clicked item's text, after clearing the current view and
    ''' showing a wait cursor.
    ''' </summary>
    Private Sub OpenRecentFile(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next 'This allows us to pass it with questionable data if needed
        Dim item As MenuItem = sender
        ' A missing file is not loaded; the menu is rebuilt from the current list and nothing else
        ' changes.
        If Not System.IO.File.Exists(item.Text) Then
            RebuildRecentFilesMenu()
            Return
        End If
        ResetMapView(Nothing, Nothing)
        Cursor = Cursors.WaitCursor
        ' Lets the wait cursor and the cleared view paint before the load blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()
        ' Under On Error Resume Next a failing load goes on here: its error is shown, and it or a
        ' rejected file leaves the window as Close does, without the title and menu updates below.
        LoadMap(item.Text, False)
        If Err.Number <> 0 Then MsgBox(Err.Description, MsgBoxStyle.Critical)
        If Err.Number <> 0 Or Map.MapFile = "" Then ResetMapView(Nothing, Nothing) : Cursor = Cursors.Default : Return
        ' These updates run only after a load that set no error and left a map file name.
        Text = "ADI: " & Map.Title
        GetToolsMenuItem.Visible = True
        ' The shift-strings command is offered only while the string table has not been shifted
        ' yet.
        If Not IsStringTableShifted() Then GetMenuShiftStrings.Visible = True
        Cursor = Cursors.Default
    End Sub

    Private Sub OnDumpMemoryClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDumpMemory.Click
        DumpMapData()
    End Sub

    ''' <summary>
    ''' Rounds a value up to the next multiple of 512, used for sector alignments
    ''' </summary>
    Public Function AlignTo512(ByVal value As Integer) As Integer

        ' value / 512 is floating division, so a remainder gives a fraction that RoundUpToWhole
        ' lifts to the next whole number. Example: 1000 gives 1.953, rounded to 2, times 512 is
        ' 1024; 1024 gives exactly 2 and stays 1024.
        Return RoundUpToWhole(value / 512) * 512

    End Function

    ''' <summary>
    ''' Rounds a value up to the next whole number
    ''' </summary>
    Public Function RoundUpToWhole(ByVal value As Double) As Object

        ' Fix drops the fractional part toward zero; when a positive value has a fraction it is
        ' above Fix, so it becomes Fix + 1 (2.1 becomes 3, 2.0 stays 2).
        If value > Fix(value) Then value = Fix(value) + 1

        Return value
    End Function

    ''' <summary>
    ''' Rounds a value up to the next multiple of 2048, used for alignments
    ''' </summary>
    Public Function AlignTo2048(ByVal value As Integer) As Integer

        ' Same rounding as AlignTo512 with a 2048 step: 3000 gives 1.46, rounded to 2, so 4096.
        Return RoundUpToWhole(value / 2048) * 2048

    End Function

    ''' <summary>
    ''' Increases the value at an address by the given amount
    ''' </summary>
    Public Function AdjustInt32AtOffset(ByVal fileName As String, ByVal offset As Long, ByVal amount As Integer) As Integer

        ' Open our input file and stream
        Dim stream As New FileStream(fileName, Open)
        ' Reads the current Int32 at offset, then reopens the file to write value + amount back to
        ' the same four bytes, and returns the new value. Example: a stored 0x100 with amount 16
        ' is rewritten as 0x110 and 0x110 is returned.
        Dim reader As New BinaryReader(stream)

        ' Seek to the correct offset and store the int
        reader.BaseStream.Seek(offset, Begin)
        Dim value As Integer = reader.ReadInt32

        ' Close the binary reader
        reader.Close()
        reader = Nothing
        ' The read stream is closed before the file is opened again for writing, so the two
        ' streams never hold the file at once.
        stream.Close()

        ' Open our input file and stream
        stream = New FileStream(fileName, Open)
        Dim writer As New BinaryWriter(stream)

        ' Seek to the correct offset and write the new int
        writer.BaseStream.Seek(offset, Current)
        writer.Write(value + amount)

        ' Close the binary writer
        writer.Close()
        stream.Close()
        writer = Nothing
        stream = Nothing

        Return value + amount

    End Function

    ''' <summary>
    ''' Inserts a number of null characters at the address.
    ''' </summary>
    Public Function InsertPaddingAtOffset(ByVal fileName As String, _
                        ByVal offset As Long, ByVal count As Integer) As OperationResult

        ' Open our input file and stream
        Dim stream As New FileStream(fileName, Open)
        ' Grows the file by count zero bytes at offset: the tail from offset to end is read into
        ' memory, then written back after the zeros. Example: a 100-byte file with offset 40 and
        ' count 8 gets zeros at 40 to 47, the old bytes 40 to 99 move to 48 to 107, and the file
        ' is 108 bytes.
        Dim reader As New BinaryReader(stream)

        ' Seek to the correct offset
        reader.BaseStream.Seek(offset, Begin)

        ' Read the data into the byte array
        Dim data() As Byte = reader.ReadBytes(stream.Length - offset)

        ' Close the binary reader
        reader.Close()
        reader = Nothing
        stream.Close()

        ' Open our input file and stream
        stream = New FileStream(fileName, Open)
        Dim writer As New BinaryWriter(stream)

        ' Seek to the correct offset
        writer.BaseStream.Seek(offset, Begin)
        Dim index As Integer
        For index = 0 To count - 1
            ' Chr(0) is a Char; BinaryWriter writes it as one 0x00 byte with its default UTF-8
            ' encoding, so count chars give count bytes.
            writer.Write(Chr(0))
        Next

        ' Every byte that was at or after offset now sits count bytes later, so any stored file
        ' offset that pointed into that range now falls count bytes short.
        writer.Write(data)

        ' Close the binary writer
        writer.Close()
        stream.Close()
        writer = Nothing
        stream = Nothing

        Return OperationResult.[Default]
    End Function

    'This one works w/o re-opening again
    Public Function InsertPaddingInStream(ByRef reader As BinaryReader, ByRef writer As BinaryWriter, ByVal offset As Long, ByVal count As Integer) As OperationResult

        ' Same insertion as InsertPaddingAtOffset, but on the caller's open reader and writer,
        ' which the caller keeps and must close. The tail is taken from the reader's stream and
        ' written to the writer's stream starting at offset.
        reader.BaseStream.Seek(offset, Begin)
        Dim data() As Byte = reader.ReadBytes(reader.BaseStream.Length - offset)

        writer.BaseStream.Seek(offset, Begin)
        Dim index As Integer
        For index = 0 To count - 1
            writer.Write(Chr(0))
        Next

        writer.Write(data)

        Return OperationResult.[Default]
    End Function

    ''' <summary>
    ''' Move back all pointers by the specified amount
    ''' </summary>
    ''' <param name="amount">The amount to move it back by</param>
    Public Sub MovePointers(ByVal amount As Integer)
        Dim index As Integer

        ' Nine records (index 0 to 8) spaced 28 bytes apart in the first tag's metadata, each with
        ' two Int32 fields at +408 and +412. Example: index 2 adjusts MetaOffset + 464 and
        ' MetaOffset + 468.
        For index = 0 To 8
            ' Each adjustment adds amount, so a negative amount lowers the stored values; every
            ' call reopens the file twice.
            AdjustInt32AtOffset(Map.MapFile, Map.Tags(0).MetaOffset + 408 + (28 * index), amount)
            AdjustInt32AtOffset(Map.MapFile, Map.Tags(0).MetaOffset + 412 + (28 * index), amount)
        Next

        ' One more Int32 at absolute file offset 716 gets the same amount, making 19 adjustments
        ' in total.
        AdjustInt32AtOffset(Map.MapFile, 716, amount)

    End Sub

    ''' <summary>
    ''' Move back all pointers by the specified amount
    ''' </summary>
    ''' <param name="amount">The amount to move it back by</param>
    Public Sub WriteBspHeaderValues(ByVal amount As Integer)
        Dim index As Integer

        'Move back the offset and magics
        For index = 0 To Map.BspCount - 1
            ' OffsetOffset and MagicOffset are file positions of the BSP's stored values, and both
            ' get the same amount; with BspCount 0 nothing is written.
            Me.AdjustInt32AtOffset(Map.MapFile, Map.Bsp(index).OffsetOffset, amount)
            Me.AdjustInt32AtOffset(Map.MapFile, Map.Bsp(index).MagicOffset, amount)
        Next

    End Sub

    Public Sub ReviewBspEntries(ByVal amount As Integer)
        Dim index As Integer

        For index = 0 To Map.BspCount - 1
            Dim current As Integer = index
        Next

    End Sub

    ''' <summary>
    ''' Runs on both showing and hiding the pane. The editor is always hidden; then the
    ''' four-character tag type picks one panel to show after hiding the other three.
    ''' </summary>
    Private Sub OnRawDataPaneVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles panRawData.VisibleChanged
        SetEditorVisible(False)
        ' Without loaded tags SelectedTagIndex has nothing to index, so the panel groups are left
        ' as they are.
        If Map.Tags Is Nothing Then Return
        ' Tag types must match exactly, trailing "!" included; any other type shows none of the
        ' four panels but also hides none of them.
        If Map.Tags(SelectedTagIndex).TagType = "snd!" Then
            SetBitmapPanelVisible(False)
            SetScenarioPanelVisible(False)
            SetModelPanelVisible(False)
            SetSoundPanelVisible()
        End If
        If Map.Tags(SelectedTagIndex).TagType = "bitm" Then
            SetSoundPanelVisible(False)
            SetScenarioPanelVisible(False)
            SetModelPanelVisible(False)
            SetBitmapPanelVisible()
        End If
        If Map.Tags(SelectedTagIndex).TagType = "sbsp" Then
            SetSoundPanelVisible(False)
            SetBitmapPanelVisible(False)
            SetModelPanelVisible(False)
            SetScenarioPanelVisible()
        End If
        If Map.Tags(SelectedTagIndex).TagType = "mode" Then
            SetSoundPanelVisible(False)
            SetBitmapPanelVisible(False)
            SetScenarioPanelVisible(False)
            SetModelPanelVisible()
        End If
    End Sub

#Region " Visibility Routines: Tabs"
    ''' <summary>
    ''' Shows or hides every sound control together; calling without an argument shows them.
    ''' </summary>
    Private Sub SetSoundPanelVisible(Optional ByVal isVisible As Boolean = True)

        GetSoundEditorGroup.Visible = isVisible
        GetSoundPropertiesGroup.Visible = isVisible
        GetSaveSoundButton.Visible = isVisible
        GetSoundOffsetTextBox.Visible = isVisible
        GetInjectChunkButton.Visible = isVisible
        GetSaveChunkButton.Visible = isVisible
        GetInjectSoundButton.Visible = isVisible
        GetPlaySoundButton.Visible = isVisible
        GetAttachHeaderCheckBox.Visible = isVisible
        GetSoundSizeTextBox.Visible = isVisible
        GetSoundFormatLabel.Visible = isVisible
        GetSoundMapLabel.Visible = isVisible
        GetChunkOffsetLabel.Visible = isVisible
        GetChunkSizeLabel.Visible = isVisible
        GetCombinedSizeLabel.Visible = isVisible
        GetSoundChannelsLabel.Visible = isVisible
        GetSoundNameLabel.Visible = isVisible
        GetSoundChunksTree.Visible = isVisible

    End Sub
    ''' <summary>
    ''' Shows or hides every bitmap control together; calling without an argument shows them.
    ''' </summary>
    Private Sub SetBitmapPanelVisible(Optional ByVal isVisible As Boolean = True)

        GetBitmapEditorGroup.Visible = isVisible
        GetBitmapPropertiesGroup.Visible = isVisible
        GetBitmapLodGroup.Visible = isVisible
        GetBitmapPictureBox.Visible = isVisible
        GetBitmapsTree.Visible = isVisible
        GetBitmapNameLabel.Visible = isVisible
        GetBitmapOffsetLabel.Visible = isVisible
        GetBitmapSizeLabel.Visible = isVisible
        GetBitmapMapLabel.Visible = isVisible
        GetBitmapPropertiesLabel.Visible = isVisible
        GetSaveBitmapLodButton.Visible = isVisible
        GetBitmapSizeTextBox.Visible = isVisible
        GetInjectTextureButton.Visible = isVisible
        GetBitmapOffsetTextBox.Visible = isVisible
        GetSaveTextureButton.Visible = isVisible
        GetInjectBitmapButton.Visible = isVisible
        GetExportButton.Visible = isVisible
        GetSaveBitmapInfoButton.Visible = isVisible
        GetInjectSubmapButton.Visible = isVisible
        GetSaveSubmapButton.Visible = isVisible
        GetBitmapLodLabel.Visible = isVisible
        GetBitmapLodTrackBar.Visible = isVisible
        GetEditBitmapButton.Visible = isVisible
        GetIncludeRawCheckBox.Visible = isVisible

    End Sub
#End Region

#Region " Button Handling Routines: Sounds"
    Private Sub ExportSoundAs(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveSound.Click

        GetSaveDialog.Title = "Select the file to save the sound to."
        ' Suggested name is the tag's file name after its last backslash; without a backslash
        ' LastIndexOf returns -1, so the whole name is used.
        GetSaveDialog.FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1)
        GetSaveDialog.Filter = "Xbox ADPCM Wave File|*.wav|Windows Media Audio File|*.wma|All Files|*.*"
        ' FilterIndex is 1-based: 1 selects the ADPCM wave filter, 2 the WMA filter, and 3 all
        ' files for any other format name.
        Select Case CurrentTagInfo.Part.Name
            Case Is = "Xbox ADPCM" : GetSaveDialog.FilterIndex = 1
            Case Is = "Windows Media Audio" : GetSaveDialog.FilterIndex = 2
            Case Else : GetSaveDialog.FilterIndex = 3
        End Select
        If GetSaveDialog.ShowDialog = DialogResult.OK Then
            ' The attach-header check box decides whether a header goes with the exported sound
            ' data.
            ExportSound(GetSaveDialog.FileName, GetAttachHeaderCheckBox.Checked)
        End If

    End Sub

    Private Sub ImportSoundAs(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInjectSound.Click

        GetOpenDialog.Title = "Select the file to inject."
        ' Uses the same default name and filter choice as the export dialog, so both start on the
        ' tag's format.
        GetOpenDialog.FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1)
        GetOpenDialog.Filter = "Xbox ADPCM Wave File|*.wav|Windows Media Audio File|*.wma|All Files|*.*"
        Select Case CurrentTagInfo.Part.Name
            Case Is = "Xbox ADPCM" : GetOpenDialog.FilterIndex = 1
            Case Is = "Windows Media Audio" : GetOpenDialog.FilterIndex = 2
            Case Else : GetOpenDialog.FilterIndex = 3
        End Select
        If GetOpenDialog.ShowDialog = DialogResult.OK Then
            ' The chosen file replaces the selected sound tag's data through InjectSound.
            InjectSound(GetOpenDialog.FileName)
        End If

    End Sub
#End Region

#Region " Button Handling Routines: Sound Subtrees"
    Private Sub ExportSoundRaw(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveChunk.Click

        GetSaveDialog.Title = "Select the file to save the sound to."
        GetSaveDialog.FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1)
        GetSaveDialog.Filter = "Xbox ADPCM Wave File|*.wav|Windows Media Audio File|*.wma|All Files|*.*"
        Select Case CurrentTagInfo.Part.Name
            Case Is = "Xbox ADPCM" : GetSaveDialog.FilterIndex = 1
            Case Is = "Windows Media Audio" : GetSaveDialog.FilterIndex = 2
            Case Else : GetSaveDialog.FilterIndex = 3
        End Select
        If GetSaveDialog.ShowDialog = DialogResult.OK Then
            ' SelectedChunk is whatever node OnSoundChunkSelected last stored, or 0 before any
            ' selection.
            Me.ExportChunk(GetSaveDialog.FileName, CInt(SelectedChunk), GetAttachHeaderCheckBox.Checked)
        End If

    End Sub

    Private Sub ImportSoundRaw(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInjectChunk.Click

        GetOpenDialog.Title = "Select the file to inject."
        GetOpenDialog.FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1)
        GetOpenDialog.Filter = "Xbox ADPCM Wave File|*.wav|Windows Media Audio File|*.wma|All Files|*.*"
        Select Case CurrentTagInfo.Part.Name
            Case Is = "Xbox ADPCM" : GetOpenDialog.FilterIndex = 1
            Case Is = "Windows Media Audio" : GetOpenDialog.FilterIndex = 2
            Case Else : GetOpenDialog.FilterIndex = 3
        End Select
        If GetOpenDialog.ShowDialog = DialogResult.OK Then
            ' Injects into the chunk index last stored by OnSoundChunkSelected.
            Me.InjectChunk(GetOpenDialog.FileName, CInt(SelectedChunk))
        End If

    End Sub

#End Region

#Region " Function Code: Bitmaps, Submaps"
    ''' <summary>
    ''' Stores the clicked node's Tag as the chunk index that the export and inject chunk buttons
    ''' use, then refreshes the display.
    ''' </summary>
    Private Sub OnSoundChunkSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trwSoundChunks.AfterSelect

        SelectedChunk = e.Node.Tag
        RefreshDisplay(False)

    End Sub
    Private Sub OnSubmapNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trwBitmaps.AfterSelect

        ' A root node has no Parent, so the first line throws and the empty Catch leaves the
        ' previous parent, chunk and preview unchanged.
        Try
            SelectedParentTag = e.Node.Parent.Tag
            ChunkNumber = e.Node.Tag
            RebuildTree(False)
            UpdatePreview()
        Catch
        End Try

    End Sub

    Private Sub ExportSubmapRaw(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveSubmap.Click

        GetSaveDialog.Title = "Select the file to save the submap to."
        ' Example: a tag file named "gun" with ChunkNumber 3 suggests "gun[3].raw".
        GetSaveDialog.FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1) & "[" & ChunkNumber.ToString & "].raw"
        GetSaveDialog.Filter = "Raw Data File (*.raw)|*.raw|All Files|*.*"
        If GetSaveDialog.ShowDialog = DialogResult.OK Then
            Me.WriteBitmapRaw(GetSaveDialog.FileName, SelectedParentTag, ChunkNumber)
        End If

    End Sub

    Private Sub ImportSubmapRaw(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInjectSubmap.Click

        GetOpenDialog.Title = "Select the file to inject."
        GetOpenDialog.FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1) & "[" & ChunkNumber.ToString & "].raw"
        GetOpenDialog.Filter = "Raw Data File (*.raw)|*.raw|All Files|*.*"
        If GetOpenDialog.ShowDialog = DialogResult.OK Then
            ' The value returned by InjectChunkData is shown in the bitmap size box.
            GetBitmapSizeTextBox.Text = InjectChunkData(GetOpenDialog.FileName, SelectedParentTag, ChunkNumber)
        End If

    End Sub
    Private Sub ApplyTagOffsetFromUi(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveBitmapInfo.Click

        ' The box text is read as hex through VB's "&h" conversion: "1A0" becomes 416. Text that
        ' is not hex throws an InvalidCastException.
        Dim offset As Integer = "&h" & GetBitmapOffsetTextBox.Text
        ' The label's text, as cycled by CycleMapMode, selects the stored value: Nulled Out writes
        ' -1, Internal writes the plain offset.
        If Not GetBitmapMapLabel.Text = "Map: Nulled Out" Then
            ' Adds 1073741824 (0x40000000). Example: 0x100 becomes 0x40000100.
            If GetBitmapMapLabel.Text = "Map: External Main Menu" Then offset = offset + 1073741824
            ' Subtracts 2147483648 (0x80000000) as a Long, then stores the result back in the
            ' Integer. Example: 0x100 becomes -2147483392, whose 32-bit pattern is 0x80000100.
            If GetBitmapMapLabel.Text = "Map: External Shared" Then offset = offset - 2147483648
            Me.WriteBitmapOffsets(SelectedParentTag, ChunkNumber, GetBitmapSizeTextBox.Text, offset)
        Else
            Me.WriteBitmapOffsets(SelectedParentTag, ChunkNumber, GetBitmapSizeTextBox.Text, -1)
        End If

    End Sub
    ''' <summary>
    ''' Hiding the plugin controls also clears their values; showing them does not refill them.
    ''' </summary>
    Private Sub SetInputPanelVisible(Optional ByVal isVisible As Boolean = True)

        GetPluginGroup.Visible = isVisible
        GetPluginInfoButton.Visible = isVisible
        GetSavePluginButton.Visible = isVisible
        If isVisible = False Then ClearPluginControls()

    End Sub
#End Region

#Region " Sapien Plugins"
    Private Sub OnSavePluginClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSavePlugin.Click

        SavePluginValues(SelectedTagIndex)

    End Sub

    ' Plugin handling routine
    Private Sub ShowPluginList(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPluginInfo.Click

        ' Builds one "path: title" line per loaded plugin; with PluginCount 0 the message box is
        ' empty.
        Dim list As String
        Dim index As Integer
        For index = 0 To PluginCount - 1
            list = list & Plugins(index).Path & ": " & Plugins(index).Title & vbCrLf
        Next
        MsgBox(list, MsgBoxStyle.Information, "Plugin System")

    End Sub

#End Region

    ' This handles cycling the tables for changing the value
    Private Sub CycleMapMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBitmapMap.Click

        ' Each click moves one step through Shared, Main Menu, Internal, Nulled Out and back to
        ' Shared; any other label text is left unchanged.
        Select Case GetBitmapMapLabel.Text
            Case Is = "Map: External Shared" : GetBitmapMapLabel.Text = "Map: External Main Menu"
            Case Is = "Map: External Main Menu" : GetBitmapMapLabel.Text = "Map: Internal"
            Case Is = "Map: Internal" : GetBitmapMapLabel.Text = "Map: Nulled Out"
            Case Is = "Map: Nulled Out" : GetBitmapMapLabel.Text = "Map: External Shared"
        End Select

    End Sub
    ''' <summary>
    ''' Shows or hides every BSP control together; calling without an argument shows them.
    ''' </summary>
    Private Sub SetScenarioPanelVisible(Optional ByVal isVisible As Boolean = True)

        GetBspEditorGroup.Visible = isVisible
        GetBspMagicLabel.Visible = isVisible
        GetBspMagicTextBox.Visible = isVisible
        GetBspSizeLabel.Visible = isVisible
        GetBspSizeTextBox.Visible = isVisible
        GetBspOffsetLabel.Visible = isVisible
        GetBspOffsetTextBox.Visible = isVisible
        GetInjectBspButton.Visible = isVisible

    End Sub

    Private Sub OnBitmapPictureClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBitmap.Click

        ShowPreviewDialog()

    End Sub

    Private Sub ShowBitmapFormatInfo(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBitmapProperties.Click
        Dim info As String
        ' Keep checking for different compression types
        Select Case GetBitmapPropertiesLabel.Text
            Case Is = "DXT1" : info = "Swizzled bitmap with interpolated color-key transparency. Uses 4 bits per pixel."
            Case Is = "DXT2/DXT3" : info = "Swizzled bitmap with explicit alpha channel. Uses 8 bits per pixel."
            Case Is = "DXT4/DXT5" : info = "Swizzled bitmap with interpolated alpha channel. Uses 8 bits per pixel."
            Case Is = "P8" : info = "8-bit monochrome bitmap. Mainly used for bump (height) mapping."
            Case Is = "A8R8G8B8" : info = "Bitmap with alpha channel that uses 32 bits per pixel."
            Case Is = "X8R8G8B8" : info = "Bitmap with no alpha channel that uses 32 bits per pixel."
            Case Is = "R5G6B5" : info = "Bitmap with no alpha channel that uses 16 bits per pixel."
            Case Is = "A1R5G5B5" : info = "Bitmap with 1-bit alpha. Uses 16 bits per pixel."
            Case Is = "A4R4G4B4" : info = "Bitmap with 4-bit alpha. Uses 16 bits per pixel."
            Case Is = "A8" : info = "8-bit alpha bitmap."
            Case Is = "Y8" : info = "8-bit intensity bitmap."
            Case Is = "AY8" : info = "8-bit combined alpha-intensity bitmap."
            Case Is = "A8Y8" : info = "16-bit alpha-intensity bitmap."
        End Select
        MsgBox(info, MsgBoxStyle.Information, "Bitmap Information")
    End Sub

    Private Sub ExportMetadataAndRaw(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveModel.Click

        ' Example: tag file "gun" of type "mode" suggests "gun[mode].meta".
        GetSaveDialog.FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1) & "[" & Map.Tags(SelectedTagIndex).TagType & "].meta"
        GetSaveDialog.Filter = "Binary Metadata|*.meta|All Files|*.*"
        GetSaveDialog.Title = "Save to which file? (Note: A directory will be created to hold raw data.)"

        If GetSaveDialog.ShowDialog = DialogResult.OK Then
            ' Raw data goes to a folder named after the chosen file without its extension, such as
            ' "gun[mode]" beside "gun[mode].meta"; it is created when missing.
            If Not Directory.Exists(GetSaveDialog.FileName.Substring(0, GetSaveDialog.FileName.LastIndexOf("."))) Then
                Directory.CreateDirectory(GetSaveDialog.FileName.Substring(0, GetSaveDialog.FileName.LastIndexOf(".")))
            End If
            ' The map file is opened only for the metadata export and closed before ExportModels
            ' writes into the folder.
            Dim reader As New BinaryReader(New FileStream(Map.MapFile, Open))
            Me.ExportTagData(CurrentMetaInfo.Count, GetSaveDialog.FileName, reader, False)
            reader.Close()
            reader = Nothing
            ExportModels(GetSaveDialog.FileName.Substring(0, GetSaveDialog.FileName.LastIndexOf(".")))
        End If

    End Sub

    ''' <summary>
    ''' Shows interface elements for models.
    ''' </summary>
    ''' <param name="isVisible">Whether or not to make it visible.  default, true</param>
    Private Sub SetModelPanelVisible(Optional ByVal isVisible As Boolean = True)

        GetModelEditorGroup.Visible = isVisible
        GetInjectRawModelButton.Visible = isVisible
        GetSaveModelButton.Visible = isVisible

    End Sub

    Private Sub ImportMetadataFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInjectRawModel.Click

        GetOpenDialog.Title = "Select the model metadata to inject."
        ' Unlike the export names, this default uses ChunkNumber in the brackets, not the tag
        ' type.
        GetOpenDialog.FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1) & "[" & ChunkNumber.ToString & "].meta"
        GetOpenDialog.Filter = "Binary Metadata (*.meta)|*.meta|All Files|*.*"
        If GetOpenDialog.ShowDialog = DialogResult.OK Then
            SaveModelTable(GetOpenDialog.FileName)
        End If

    End Sub

    Private Sub ExportMetadataFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveBitmap.Click

        GetSaveDialog.FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1) & "[" & Map.Tags(SelectedTagIndex).TagType & "].meta"
        GetSaveDialog.Filter = "Binary Metadata|*.meta|All Files|*.*"
        GetSaveDialog.Title = "Save to which file? (Note: A directory will be created to hold raw data."

        ' Exports the selected bitmap tag's metadata to the chosen file; False is passed as the
        ' second argument to ExportBitmaps.
        If GetSaveDialog.ShowDialog = DialogResult.OK Then ExportBitmaps(GetSaveDialog.FileName, False)

    End Sub

    Private Sub ImportMetadataAndRaw(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInjectBitmap.Click

        GetOpenDialog.FileName = Map.Tags(SelectedTagIndex).Filename.Substring(Map.Tags(SelectedTagIndex).Filename.LastIndexOf("\") + 1) & "[" & Map.Tags(SelectedTagIndex).TagType & "].meta"
        GetOpenDialog.Filter = "Binary Metadata|*.meta|All Files|*.*"
        GetOpenDialog.Title = "Inject which file?"


        ' The include-raw check box decides whether SaveMap also brings in raw data along with the
        ' chosen metadata file.
        If GetOpenDialog.ShowDialog = DialogResult.OK Then SaveMap(GetOpenDialog.FileName, GetIncludeRawCheckBox.Checked)

    End Sub

    Private Sub OpenSecondaryForm(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditBitmap.Click

        ' The editor is shown modeless and gets this form as its argument; clearing the local
        ' variable does not close it.
        Dim editor As New BitmapEditorForm(Me)
        editor.Show()
        editor = Nothing

    End Sub

    Private Sub ToggleMediaPlayer(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPlaySound.Click

        ' Player visibility is the toggle state: visible means playing, so the click stops it and
        ' goes back to the properties view.
        If GetMediaPlayer.Visible Then
            GetMediaPlayer.Stop()
            ' Clearing FileName after Stop detaches the player from Sound.wav, which the next play
            ' click writes again.
            GetMediaPlayer.FileName = ""
            GetPlaySoundButton.Text = "Media Player"
            GetMediaPlayer.Visible = False
            GetSoundPropertiesGroup.Visible = True

            ' Re-enables the tag tree, which stays disabled while the player is shown.
            GetTagTree.Enabled = True

        Else
            GetPlaySoundButton.Text = "Properties"
            GetSoundPropertiesGroup.Visible = False
            GetMediaPlayer.Visible = True
            ' The current sound is exported with its header to a fixed file under the startup
            ' folder, then the player opens that file; each play overwrites it.
            ExportSound(Application.StartupPath + "\Data\Sound.wav", True)
            GetMediaPlayer.FileName = Application.StartupPath + "\Data\Sound.wav"

            ' With the tree disabled the selected tag cannot change while its exported sound is
            ' playing.
            GetTagTree.Enabled = False
        End If

    End Sub

    Private Sub ResizeRenderPanelToMatch(ByVal sender As Object, ByVal e As System.EventArgs) Handles panInformation.Resize

        ' The panel items fill the information pane before ApplyPanelSizes lays out the rest.
        GetXPanderItems.Width = GetInformationPane.Width
        GetXPanderItems.Height = GetInformationPane.Height
        ApplyPanelSizes()

    End Sub

    Private Sub LayoutControlsOnResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles xpcMetaScanner.Resize

        ' Widths follow the container minus fixed margins. A width of 300 gives 284, 212 and 284.
        GetItemsListView.Width = GetMetaScannerXPander.Width - 16
        GetSwapNameComboBox.Width = GetMetaScannerXPander.Width - 88
        GetSwapButton.Width = GetMetaScannerXPander.Width - 16

    End Sub

End Class
