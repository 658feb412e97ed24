Partial Public Class MainForm

    ''' <summary>
    ''' Each accessor returns the designer field as it stands, so callers work on the live control
    ''' and any change they make shows on the form at once.
    ''' </summary>
    Private Function GetOpenDialog() As OpenFileDialog
        Return fdlgOpenMap
    End Function
    Private Function GetSaveDialog() As SaveFileDialog
        Return dlgSaveMap
    End Function
    Private Function GetFolderDialog() As System.Windows.Forms.FolderBrowserDialog
        Return folderBrowserDialog
    End Function
    ''' <summary>
    ''' SaveMap sets this tree's SelectedNode to the bitmap tag's node after LoadMap reloads the
    ''' map, so the selection returns to the tag that was just saved.
    ''' </summary>
    Private Function GetTagTree() As TreeView
        Return trwTagViewer
    End Function
    ''' <summary>
    ''' SaveMap reads this text before LoadBitmaps and LoadMap run and writes it back after
    ''' reselecting the tag node, because the reload and the selection replace it.
    ''' </summary>
    Private Function GetTagTextBox() As TextBox
        Return txtFilename
    End Function
    Private Function GetMetaOffsetTextBox() As TextBox
        Return txtMO
    End Function
    Private Function GetMetaSizeTextBox() As TextBox
        Return txtMS
    End Function
    Private Function GetIdentifierTextBox() As TextBox
        Return txtTI
    End Function
    Private Function GetTagComboBox() As ComboBox
        Return cmbInfoTagType
    End Function
    Private Function GetMapMagicLabel() As Label
        Return lblMM
    End Function
    Private Function GetChecksumLabel() As Label
        Return lblTTC
    End Function
    Private Function GetHashLabel() As Label
        Return lblCRC
    End Function
    Private Function GetStringIndexOffsetLabel() As Label
        Return lblSIO
    End Function
    Private Function GetMapNameLabel() As Label
        Return lblMN
    End Function
    Private Function GetTagCountLabel() As Label
        Return lblTC
    End Function
    Private Function GetTagIndexOffsetLabel() As Label
        Return lblIO
    End Function
    Private Function GetMetadataOffsetLabel() As Label
        Return lblMDO
    End Function
    Private Function GetHalo1DataXPander() As XPanderControl.XPander
        Return xpcHaloData
    End Function
    Private Function GetHalo2DataXPander() As XPanderControl.XPander
        Return xpcRawData
    End Function
    Private Function GetItemsListView() As ListView
        Return lstDependency
    End Function
    Private Function GetSwapTagComboBox() As ComboBox
        Return cmbSwapTag
    End Function
    Private Function GetSwapNameComboBox() As ComboBox
        Return cmbSwapName
    End Function
    Private Function GetSwapButton() As Button
        Return btnSwap
    End Function
    Private Function GetMetaScannerXPander() As XPanderControl.XPander
        Return xpcMetaScanner
    End Function
    Private Function GetDependencyOption() As RadioButton
        Return radDependency
    End Function
    Private Function GetLoneIdOption() As RadioButton
        Return radLoneID
    End Function
    Private Function GetReflexiveOption() As RadioButton
        Return radReflexive
    End Function
    ''' <summary>
    ''' This returns the same radio button as GetScriptOption, so checking or changing it through
    ''' either accessor affects both.
    ''' </summary>
    Private Function GetStringRefOption() As RadioButton
        Return radScriptReference
    End Function
    Private Function GetScriptOption() As RadioButton
        Return radScriptReference
    End Function
    ''' <summary>
    ''' This returns the same menu item as GetEditModeMenuItem, so a change made through one shows
    ''' through the other.
    ''' </summary>
    Private Function GetReferencedByOption() As MenuItem
        Return mnuInvsDepMode
    End Function
    Private Function GetEditModeMenuItem() As MenuItem
        Return mnuInvsDepMode
    End Function
    Private Function GetMetaEditorXPander() As XPanderControl.XPander
        Return xpcUseless
    End Function
    Private Function GetRecursiveCheckBox() As CheckBox
        Return chkRecursive
    End Function
    Private Function GetRecursiveInjectMenuItem() As MenuItem
        Return mnuInconsistancies
    End Function
    Private Function GetToolsMenuItem() As MenuItem
        Return mnuTools
    End Function
    Private Function GetMenuShiftStrings() As MenuItem
        Return mnuShiftStrings
    End Function
    Private Function GetMenuCompiler() As MenuItem
        Return mnuCompiler
    End Function
    Private Function GetBlueGuerillaMenuItem() As MenuItem
        Return mnuBlueGuerilla
    End Function
    Private Function GetMenuBetaStuff() As MenuItem
        Return mnuBetaStuff
    End Function
    Private Function GetTechnicalStuffMenuItem() As MenuItem
        Return mnuMicrosoft
    End Function
    Private Function GetDebugStuffMenuItem() As MenuItem
        Return mnuDebug
    End Function
    Private Function GetSortMenuItem() As MenuItem
        Return mnuAlphabetize
    End Function
    ''' <summary>
    ''' GetEnableRenameMenuItem and GetRenameMenuItem return this same mnuSbTagType item, so the
    ''' three accessors share one menu item's state.
    ''' </summary>
    Private Function GetGroupByTypeOption() As MenuItem
        Return mnuSbTagType
    End Function
    ''' <summary>
    ''' GetDisableRenameMenuItem returns this same mnuSbFolders item, so a change made through
    ''' either accessor shows on both.
    ''' </summary>
    Private Function GetFolderViewOption() As MenuItem
        Return mnuSbFolders
    End Function
    Private Function GetEnableRenameMenuItem() As MenuItem
        Return mnuSbTagType
    End Function
    Private Function GetDisableRenameMenuItem() As MenuItem
        Return mnuSbFolders
    End Function
    Private Function GetRenameMenuItem() As MenuItem
        Return mnuSbTagType
    End Function
    Private Function GetFileMenu() As MenuItem
        Return mnuFile
    End Function
    Private Function GetMenuOpenFile() As MenuItem
        Return mnuFileOpen
    End Function
    Private Function GetMenuClose() As MenuItem
        Return mnuFileClose
    End Function
    Private Function GetMenuFirstSeparator() As MenuItem
        Return mnuFileSep1
    End Function
    Private Function GetMenuSeparator() As MenuItem
        Return mnuFileSep2
    End Function
    Private Function GetMenuExit() As MenuItem
        Return mnuFileExit
    End Function
    Private Function GetSoundEditorGroup() As GroupBox
        Return grpSoundEditor
    End Function
    Private Function GetSoundPropertiesGroup() As GroupBox
        Return grpSoundProperties
    End Function
    Private Function GetPlaySoundButton() As Button
        Return btnPlaySound
    End Function
    Private Function GetMediaPlayer() As AxMediaPlayer.AxMediaPlayer
        Return wmpSound
    End Function
    Private Function GetAttachHeaderCheckBox() As CheckBox
        Return chkAttachHeader
    End Function
    Private Function GetSoundChunksTree() As TreeView
        Return trwSoundChunks
    End Function
    Private Function GetCombinedSizeLabel() As Label
        Return lblCombinedSize
    End Function
    Private Function GetSoundMapLabel() As Label
        Return lblSoundMap
    End Function
    Private Function GetInjectChunkButton() As Button
        Return btnInjectChunk
    End Function
    Private Function GetSaveChunkButton() As Button
        Return btnSaveChunk
    End Function
    Private Function GetInjectSoundButton() As Button
        Return btnInjectSound
    End Function
    Private Function GetChunkOffsetLabel() As Label
        Return lblSoundOffset
    End Function
    Private Function GetChunkSizeLabel() As Label
        Return lblSoundSize
    End Function
    Private Function GetSaveSoundButton() As Button
        Return btnSaveSound
    End Function
    Private Function GetSoundOffsetTextBox() As TextBox
        Return txtSoundOffset
    End Function
    Private Function GetSoundSizeTextBox() As TextBox
        Return txtSoundSize
    End Function
    Private Function GetSoundFormatLabel() As Label
        Return lblSoundFormat
    End Function
    Private Function GetSoundChannelsLabel() As Label
        Return lblSoundChannels
    End Function
    Private Function GetSoundNameLabel() As Label
        Return lblSoundName
    End Function
    Private Function GetBspEditorGroup() As GroupBox
        Return grpBspEditor
    End Function
    Private Function GetBspMagicTextBox() As TextBox
        Return txtBspMagic
    End Function
    Private Function GetBspSizeTextBox() As TextBox
        Return txtBspSize
    End Function
    Private Function GetBspOffsetTextBox() As TextBox
        Return txtBspOffset
    End Function
    Private Function GetBspMagicLabel() As Label
        Return lblBspMagic
    End Function
    Private Function GetBspSizeLabel() As Label
        Return lblBspSize
    End Function
    Private Function GetBspOffsetLabel() As Label
        Return lblBspOffset
    End Function
    Private Function GetInjectBspButton() As Button
        Return btnInjectBsp
    End Function
    Private Function GetModelEditorGroup() As GroupBox
        Return grpModelEditor
    End Function
    Private Function GetInjectRawModelButton() As Button
        Return btnInjectRawModel
    End Function
    Private Function GetSaveModelButton() As Button
        Return btnSaveModel
    End Function
    Private Function GetPluginGroup() As GroupBox
        Return grpPlugin
    End Function
    Private Function GetPluginInfoButton() As Button
        Return btnPluginInfo
    End Function
    Private Function GetSavePluginButton() As Button
        Return btnSavePlugin
    End Function
    Private Function GetBitmapEditorGroup() As GroupBox
        Return grpBitmapEditor
    End Function
    Private Function GetBitmapPropertiesGroup() As GroupBox
        Return grpBitmapProperties
    End Function
    ''' <summary>
    ''' UpdatePreview hands this box to TagWriter and then stores its Image as the selected entry's
    ''' Thumbnail, so the thumbnail is whatever ShowBitmap has just drawn there.
    ''' </summary>
    Private Function GetBitmapPictureBox() As PictureBox
        Return picBitmap
    End Function
    ''' <summary>
    ''' Only the picBitmap field is reassigned; no control is added to or removed from the form.
    ''' UpdatePreview passes back the box it just read, so the field keeps pointing at the same
    ''' control.
    ''' </summary>
    Private Sub SetBitmapPictureBox(ByVal value As PictureBox)
        picBitmap = value
    End Sub
    ''' <summary>
    ''' RebuildTree clears and refills this tree with one parent node per bitmap, whose Tag is the
    ''' bitmap index, and one child per chunk, whose Tag is the chunk index within that bitmap.
    ''' </summary>
    Private Function GetBitmapsTree() As TreeView
        Return trwBitmaps
    End Function
    ''' <summary>
    ''' RebuildTree sets this label to the selected tag's Filename on both its rebuild and refresh
    ''' paths.
    ''' </summary>
    Private Function GetBitmapNameLabel() As Label
        Return lblBitmapName
    End Function
    ''' <summary>
    ''' RebuildTree writes "Map: " followed by the chunk's source name, one of Internal, External
    ''' Shared or External Main Menu, as LoadBitmaps set it.
    ''' </summary>
    Private Function GetBitmapMapLabel() As Label
        Return lblBitmapMap
    End Function
    ''' <summary>
    ''' UpdatePreview copies TagWriter's info text into the entry's Reference.Text2 and then into
    ''' this label. When any map file fails to open, the label keeps its previous text.
    ''' </summary>
    Private Function GetBitmapPropertiesLabel() As Label
        Return lblBitmapProperties
    End Function
    ''' <summary>
    ''' RebuildTree shows the chunk offset here in hex, after LoadBitmaps has taken off the location
    ''' flag. For example, a stored 0x80001000 shared chunk shows as 1000.
    ''' </summary>
    Private Function GetBitmapOffsetTextBox() As TextBox
        Return txtBitmapOffset
    End Function
    ''' <summary>
    ''' RebuildTree shows the chunk size here in decimal, read from the size slot that lines up with
    ''' the offset by index.
    ''' </summary>
    Private Function GetBitmapSizeTextBox() As TextBox
        Return txtBitmapSize
    End Function
    Private Function GetIncludeRawCheckBox() As CheckBox
        Return chkBitmapEoF
    End Function
    Private Function GetBitmapOffsetLabel() As Label
        Return lblBitmapOffset
    End Function
    Private Function GetBitmapSizeLabel() As Label
        Return lblBitmapSize
    End Function
    Private Function GetInjectTextureButton() As Button
        Return btnInjectTexture
    End Function
    Private Function GetSaveTextureButton() As Button
        Return btnSaveTexture
    End Function
    Private Function GetInjectBitmapButton() As Button
        Return btnInjectBitmap
    End Function
    Private Function GetExportButton() As Button
        Return btnSaveBitmap
    End Function
    Private Function GetSaveBitmapInfoButton() As Button
        Return btnSaveBitmapInfo
    End Function
    Private Function GetInjectSubmapButton() As Button
        Return btnInjectSubmap
    End Function
    Private Function GetSaveSubmapButton() As Button
        Return btnSaveSubmap
    End Function
    Private Function GetBitmapLodGroup() As GroupBox
        Return grpBitmapLod
    End Function
    Private Function GetSaveBitmapLodButton() As Button
        Return btnSaveBitmapLod
    End Function
    Private Function GetBitmapLodLabel() As Label
        Return lblBitmapLod
    End Function
    Private Function GetBitmapLodTrackBar() As TrackBar
        Return sldBitmapLod
    End Function
    Private Function GetEditBitmapButton() As Button
        Return btnEditBitmap
    End Function
    Private Function GetXPanderItems() As XPanderControl.XPanderList
        Return xplLeft
    End Function
    Private Function GetInformationPane() As TD.Eyefinder.NavigationPane
        Return panInformation
    End Function
    Private Function GetRightNavigationBar() As TD.Eyefinder.NavigationBar
        Return navRight
    End Function

End Class
