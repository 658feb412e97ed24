#Region "Options and Imports"
Imports System.IO.Directory
Imports Microsoft.VisualBasic.DateAndTime
Imports Functions
Imports Functions.Functions
Imports System.Configuration.ConfigurationSettings
#End Region

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The ActiveX media player and the common dialogs need a single-threaded apartment. The
    ''' attribute only has effect when this method is the process entry point.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub RunApplication()
        ' This blocks until the form closes.
        Application.Run(New MainForm)
    End Sub

    Friend WithEvents _browseButton As Button
    Friend WithEvents _menuOpen As MenuItem
    Friend WithEvents _menuSave As MenuItem
    Friend WithEvents _menuClose As MenuItem
    Friend WithEvents _menuExport As MenuItem
    Friend WithEvents _menuImport As MenuItem
    Friend WithEvents _menuRefresh As MenuItem
    Friend WithEvents _treeContextMenu As ContextMenu
    Friend WithEvents _menuRename As MenuItem
    Friend WithEvents _menuDelete As MenuItem
    Friend WithEvents _modeRadioButton As RadioButton
    Friend WithEvents _menuProperties As MenuItem
    Friend WithEvents _mediaPlayer As AxMediaPlayer.AxMediaPlayer
    Friend WithEvents _menuPlay As MenuItem
    Friend WithEvents _menuPause As MenuItem
    Friend WithEvents _menuStop As MenuItem
    Friend WithEvents _menuNext As MenuItem
    Friend WithEvents _playbackGroup As GroupBox
    Friend WithEvents _menuCopy As MenuItem
    Friend WithEvents _menuPaste As MenuItem
    Friend WithEvents _exportButton As Button
    Friend WithEvents _menuAbout As MenuItem
    Friend WithEvents _autoPlayCheckBox As CheckBox
    Friend WithEvents _paneSplitter As Splitter
    Friend WithEvents _menuView As MenuItem
    Friend WithEvents _mapsPane As TD.Eyefinder.NavigationPane
    Friend WithEvents _menuHelp As MenuItem
    Friend WithEvents _tagsPane As TD.Eyefinder.NavigationPane
    Friend WithEvents _menuZoom As MenuItem
    Friend WithEvents _menuFit As MenuItem
    Friend WithEvents _menuReset As MenuItem
    Friend WithEvents _menuUndo As MenuItem
    Friend WithEvents _menuRedo As MenuItem
    Friend WithEvents _navigationBar As TD.Eyefinder.NavigationBar
    Friend WithEvents _menuTools As MenuItem
    Friend WithEvents _infoPane As TD.Eyefinder.NavigationPane
    Friend WithEvents _previewPane As TD.Eyefinder.NavigationPane
    Friend WithEvents _menuWindow As MenuItem
    Friend WithEvents _menuEdit As MenuItem
    Friend WithEvents _logPane As TD.Eyefinder.NavigationPane
    Friend WithEvents _firstMenuItem As MenuItem
    Friend WithEvents _refreshButton As Button
    Friend WithEvents _closeButton As Button
    Friend WithEvents _statusLabel As Label
    Friend WithEvents _menuSettings As MenuItem
    Friend WithEvents _menuUpdate As MenuItem
    Friend WithEvents _fourthMenuItem As MenuItem
    Friend WithEvents _fifthMenuItem As MenuItem
    Friend WithEvents _titleLabel As Label
    Friend WithEvents _menuRecent As MenuItem
    Friend WithEvents _menuRecentClear As MenuItem
    Friend WithEvents _pathLabel As Label
    Friend WithEvents _nameTextBox As TextBox
    Friend WithEvents _sizeTextBox As TextBox
    Friend WithEvents _headerLabel As Label
    Friend WithEvents _versionLabel As Label
    Friend WithEvents _sizeLabel As Label
    Friend WithEvents _offsetLabel As Label
    Friend WithEvents _countLabel As Label
    Friend WithEvents _menuSearch As MenuItem
    Friend WithEvents _searchGroup As GroupBox
    Friend WithEvents _searchButton As Button
    Friend WithEvents _caseCheckBox As CheckBox
    Friend WithEvents _searchLabel As Label
    Friend WithEvents _mapTree As TreeView
    Friend WithEvents _moveUpButton As Button
    Friend WithEvents _moveDownButton As Button
    Friend WithEvents _volumeTrackBar As TrackBar
    Private WithEvents _currentState As StatusPanel
    Private WithEvents _viewState As BitmapPreviewForm
    Friend WithEvents _tagTree As TreeView
    Friend WithEvents _tagLabel As Label
    Friend WithEvents _tagCountLabel As Label
    Friend WithEvents _tagNameLabel As Label
    Friend WithEvents _tagTextBox As TextBox
    Friend WithEvents _tagGroup As GroupBox
    Friend WithEvents _tagAddButton As Button
    Friend WithEvents _tagComboBox As ComboBox
    Friend WithEvents _tagRemoveButton As Button
    Friend WithEvents _applyButton As Button
    Friend WithEvents _optionsGroup As GroupBox
    Friend WithEvents _openDialog As OpenFileDialog
    Friend WithEvents _saveDialog As SaveFileDialog
    Friend WithEvents _menuOpenFile As MenuItem
    Friend WithEvents _progressLabel As Label
    Friend WithEvents _totalLabel As Label
    Friend WithEvents _nextButton As System.Windows.Forms.Button
    Friend WithEvents _previousButton As System.Windows.Forms.Button
    Friend WithEvents _linkLabel As Label
    Friend WithEvents _filterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _filterLabel As Label
    Friend WithEvents _dateLabel As Label
    Friend WithEvents _timeLabel As Label
    Friend WithEvents _resetButton As System.Windows.Forms.Button
    Friend WithEvents _commentTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _authorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _authorLabel As Label
    Friend WithEvents _commentLabel As Label
    Friend WithEvents _idLabel As Label
    Friend WithEvents _lengthLabel As Label
    Friend WithEvents _formatLabel As Label
    Friend WithEvents _menuFind As MenuItem
    Friend WithEvents _detailsGroup As GroupBox
    Friend WithEvents _playButton As Button
    Friend WithEvents _menuSelectAll As MenuItem
    Friend WithEvents _pathTextBox As TextBox
    Friend WithEvents _listRadioButton As RadioButton
    Friend WithEvents _menuShowHidden As MenuItem
    Friend WithEvents _hiddenCheckBox As CheckBox
    Friend WithEvents _menuSort As MenuItem
    Friend WithEvents _folderDialog As FolderBrowserDialog
    Friend WithEvents _menuFullScreen As MenuItem
    Friend WithEvents _menuHelpTopics As MenuItem
    Friend WithEvents _expanderFiles As XPanderControl.XPander
    Friend WithEvents ChunkPanel As XPanderControl.XPander
    Friend WithEvents _expanderDetails As XPanderControl.XPander
    Friend WithEvents _expanderPreview As XPanderControl.XPander
    Friend WithEvents _expanderOptions As XPanderControl.XPander
    Friend WithEvents _expanderList As XPanderControl.XPanderList
    Friend WithEvents _menuToolbar As MenuItem
    Friend WithEvents _expanderSearch As XPanderControl.XPander
    Friend WithEvents _sortByNameRadio As RadioButton
    Friend WithEvents _sortByDateRadio As RadioButton
    Friend WithEvents _expanderExport As XPanderControl.XPander
    Friend WithEvents _exportGroup As GroupBox
    Friend WithEvents _exportPathTextBox As TextBox
    Friend WithEvents _exportPathLabel As Label
    Friend WithEvents _exportNameTextBox As TextBox
    Friend WithEvents _mainMenu As MainMenu
    Friend WithEvents _exportStatusLabel As Label
    Friend WithEvents _exportBrowseButton As Button
    Friend WithEvents _exportFilterTextBox As TextBox
    Friend WithEvents _menuExportAll As MenuItem
    Friend WithEvents _exportFormatLabel As Label
    Friend WithEvents _exportRunButton As Button
    Friend WithEvents _exportFormatCombo As ComboBox
    Friend WithEvents _encodingCombo As ComboBox
    Friend WithEvents _resultsList As ListView
    Friend WithEvents _nameColumn As ColumnHeader
    Friend WithEvents _sizeColumn As ColumnHeader
    Friend WithEvents _columnsGroup As GroupBox
    Friend WithEvents _columnUpButton As Button
    Friend WithEvents _columnDownButton As Button
    Friend WithEvents _previewGroup As GroupBox
    Friend WithEvents _previewLabel As Label
    Friend WithEvents _menuPreview As MenuItem
    Friend WithEvents _previewPlayButton As Button
    Friend WithEvents _previewStopButton As Button
    Friend WithEvents _previewNextButton As Button
    Friend WithEvents _previewPrevButton As Button
    Friend WithEvents _previewTree As TreeView
    Friend WithEvents _previewPicture As PictureBox
    Friend WithEvents _infoGroup As GroupBox
    Friend WithEvents _infoButton As Button
    Friend WithEvents _infoNameLabel As Label
    Friend WithEvents _infoPathLabel As Label
    Friend WithEvents _infoSizeLabel As Label
    Friend WithEvents _infoTextBox As TextBox
#End Region
#Region " Central Data "


#Region "Variables"
    Public Map As HaloMapStruct
    Public SelectedTagIndex As Integer
    Private _isInitialized As Boolean = True

    Dim _cachedMap As HaloMapStruct

    Dim _libraryCount As Integer

    Dim _libraries() As LibraryEntry

    Dim _libraryPanes() As TD.Eyefinder.NavigationPane

    Dim RecentFiles As New Functions.RecentFile

    Public RecentMenuItems() As MenuItem

    Dim Sounds As New BspCollection

    Dim CurrentTagInfo As New ExportOptions

    Dim CurrentMetaInfo As New MetaInfo

    Dim _animationCollection As AnimationCollection

    Dim SelectedChunk As Short
    Dim SelectedParentTag As Integer
    Dim ChunkNumber As Short

    Dim _previewImage As Image
    Dim _currentBspIndex As Integer

    Dim _loadedPlugin As New Object
#End Region
#Region " Glue Here It Going To Go Global Is Bad But Getting Ugh "

    Dim PluginCount As Integer
    Private Plugins() As PluginEntry
    Private _labelCache() As Label
    Private _pluginTextBoxes() As TextBox

#End Region
#End Region

    Private _components As System.ComponentModel.IContainer

    Sub New()
        MyBase.New()
        InitializeComponent()
        ' Field initializers have already run after MyBase.New, so this replaces the Object
        ' created by the field's initializer with Nothing.
        _loadedPlugin = Nothing

        ' This runs after InitializeComponent, because it uses designer-created controls that do
        ' not exist before that call.
        Dim a As New TD.Eyefinder.Office2003Renderer
        ' CType throws InvalidCastException if the renderer is not an Office2003Renderer. The
        ' instance created on the line above is discarded and never used.
        a = CType(z3().Renderer, TD.Eyefinder.Office2003Renderer)
        a.ColorScheme = CType(2, TD.Eyefinder.Office2003Renderer.Office2003ColorScheme)
        z3().Invalidate(True)
        ' This is read only after ColorScheme is assigned, so it takes its value under the scheme
        ' set above.
        z3().BackColor = a.PaneBackgroundColor1

        Dim b As New ImageList()

        ' Paths are built from Application.StartupPath, not the current directory. A missing or
        ' unreadable file makes the Bitmap constructor throw, and construction of the form fails.
        b.Images.Add(New Bitmap(Application.StartupPath + "\Data\Images\folder.ico"))
        b.Images.Add(New Bitmap(Application.StartupPath + "\Data\Images\pgear.ico"))
        b.Images.Add(New Bitmap(Application.StartupPath + "\Data\Images\pcd.ico"))
        b.Images.Add(New Bitmap(Application.StartupPath + "\Data\Images\ppencil.ico"))

        ' Each image's position in the list is the ImageIndex a node uses for it: folder 0, pgear
        ' 1, pcd 2, ppencil 3. Appending keeps these indices, while inserting or reordering shifts
        ' them.
        _tagTree.ImageList = b

        LoadLibraryList()
        ResolveLibraryNames()

        CreateLibraryInstances()
        BuildNavigationPanes()


        RecentFiles.Application_Name = "ADI"
        ' Session_ID is assigned as a string, so the number is converted with CStr.
        RecentFiles.Session_ID = CStr(619259)
        ' This runs after Application_Name and Session_ID are set, so the menu is built from the
        ' recent-file list they identify.
        RebuildRecentFilesMenu()

        Dim commands As String()
        ' GetCommandLineArgs puts the executable path at index 0, so a length of 2 means exactly
        ' one argument. For example, "editor.exe level.map" gives two elements and opens
        ' level.map. A quoted path with spaces stays one element. No arguments, or two or more,
        ' skip the startup load.
        commands = Environment.GetCommandLineArgs()
        If commands.Length = 2 Then
            Cursor = Cursors.WaitCursor
            ' Pending window messages are processed here, before LoadMap blocks the thread.
            Application.DoEvents()
            ' This runs inside the constructor on the UI thread. An exception from LoadMap
            ' propagates out of New, so Application.Run never receives a form.
            LoadMap(commands(1), False)
            ' Title is read after LoadMap, so the caption reflects the map just loaded.
            Text = "ADI: " + Map.Title

            ' Both branches set every item explicitly, so visibility never depends on designer
            ' defaults or on a previous map.
            If Map.Format = HaloMapStruct.HaloFormat.Custom Then
                ' For a Custom map, this item is shown only when the string table is not shifted.
                ' Otherwise it keeps whatever visibility it already had.
                If Not IsStringTableShifted() Then
                    _menuShowHidden.Visible = True
                End If
                _menuFind.Visible = True
                F5().Visible = True
                _menuFullScreen.Visible = True
                X4().Visible = True
                E5().Visible = True

            Else
                _menuShowHidden.Visible = False
                _menuFind.Visible = False
                F5().Visible = False
                _menuFullScreen.Visible = False
                X4().Visible = False
                E5().Visible = False
            End If

            ' This is shown for every format once a map is loaded from the command line.
            I4().Visible = True
            Cursor = Cursors.Default
        End If

    End Sub


    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Other managed objects are released only on an explicit Dispose call. During finalization
        ' they may already have been finalized.
        If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
