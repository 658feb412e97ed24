' Defines the main window of a Windows Forms map editor and its entry point: Main runs the message
' loop on a new instance, and the form's controls and shared editing state live in its fields. The
' constructor builds the designer controls first, then styles the right navigation bar, loads the
' tree icons, prepares the libraries and their panes, and sets up the recent-files menu. If
' exactly one command-line argument is given, it loads that map and shows or hides menus by the
' map's format. Dispose releases the component container before the base form.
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
    ''' STAThread puts the main thread in a single-threaded apartment, which Windows Forms dialogs,
    ''' the clipboard and the hosted ActiveX media player need; Application.Run then blocks until
    ''' this form closes.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New MainForm)
    End Sub

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls; each field stays Nothing until
    ''' InitializeComponent assigns it.
    ''' </summary>
    Friend WithEvents btnInjectTexture As Button
    Friend WithEvents mnuFileExit As MenuItem
    Friend WithEvents mnuBlueGuerilla As MenuItem
    Friend WithEvents mnuFileClose As MenuItem
    Friend WithEvents mnuMicrosoft As MenuItem
    Friend WithEvents mnuReReference As MenuItem
    Friend WithEvents mnuDefuck As MenuItem
    Friend WithEvents mnuDependency As ContextMenu
    Friend WithEvents mnuSbTagType As MenuItem
    Friend WithEvents mnuNull As MenuItem
    Friend WithEvents radScriptReference As RadioButton
    Friend WithEvents mnuAdvReflexive As MenuItem
    Friend WithEvents wmpSound As AxMediaPlayer.AxMediaPlayer
    Friend WithEvents mnuInconsistancies As MenuItem
    Friend WithEvents mnuBetaSep1 As MenuItem
    Friend WithEvents mnuMsSep1 As MenuItem
    Friend WithEvents mnuResourcesSep1 As MenuItem
    Friend WithEvents grpSoundEditor As GroupBox
    Friend WithEvents mnuDumpMemory As MenuItem
    Friend WithEvents mnuAddRawToEnd As MenuItem
    Friend WithEvents btnSaveBitmap As Button
    Friend WithEvents mnuAbout As MenuItem
    Friend WithEvents chkAttachHeader As CheckBox
    Friend WithEvents splMain As Splitter
    Friend WithEvents mnuView As MenuItem
    Friend WithEvents panRawData As TD.Eyefinder.NavigationPane
    Friend WithEvents mnuDebug As MenuItem
    Friend WithEvents panTagEditor As TD.Eyefinder.NavigationPane
    Friend WithEvents mnuFindLocation As MenuItem
    Friend WithEvents mnuSbFolders As MenuItem
    Friend WithEvents mnuZeroPad As MenuItem
    Friend WithEvents mnuSSE As MenuItem
    Friend WithEvents mnuRebuildMap As MenuItem
    Friend WithEvents navRight As TD.Eyefinder.NavigationBar
    Friend WithEvents mnuTools As MenuItem
    Friend WithEvents panInformation As TD.Eyefinder.NavigationPane
    Friend WithEvents panMetaFunctions As TD.Eyefinder.NavigationPane
    Friend WithEvents mnuXapien As MenuItem
    Friend WithEvents mnuInvsDepMode As MenuItem
    Friend WithEvents panMetaScanner As TD.Eyefinder.NavigationPane
    Friend WithEvents mnuFile As MenuItem
    Friend WithEvents btnSaveBitmapInfo As Button
    Friend WithEvents btnInjectBitmap As Button
    Friend WithEvents lblBitmapMap As Label
    Friend WithEvents mnuDefaultEditor As MenuItem
    Friend WithEvents mnuChecksums As MenuItem
    Friend WithEvents mnuDepSep1 As MenuItem
    Friend WithEvents mnuToolsSep1 As MenuItem
    Friend WithEvents lblBitmapOffset As Label
    Friend WithEvents mnuFileSep1 As MenuItem
    Friend WithEvents mnuFileSep2 As MenuItem
    Friend WithEvents lblFilename As Label
    Friend WithEvents txtBspOffset As TextBox
    Friend WithEvents txtBitmapSize As TextBox
    Friend WithEvents lblBitmapProperties As Label
    Friend WithEvents lblBspSize As Label
    Friend WithEvents lblSoundSize As Label
    Friend WithEvents lblSoundOffset As Label
    Friend WithEvents lblSoundChannels As Label
    Friend WithEvents mnuFind As MenuItem
    Friend WithEvents grpBspEditor As GroupBox
    Friend WithEvents btnSwap As Button
    Friend WithEvents chkBitmapEoF As CheckBox
    Friend WithEvents lblBspMagic As Label
    Friend WithEvents trwSoundChunks As TreeView
    Friend WithEvents btnInjectSubmap As Button
    Friend WithEvents btnSavePlugin As Button
    Friend WithEvents sldBitmapLod As TrackBar
    ''' <summary>
    ''' These two are Private rather than Friend, so only this class can reach them, though their
    ''' events can still be handled here through WithEvents.
    ''' </summary>
    Private WithEvents MapBrowser As StatusPanel
    Private WithEvents PreviewForm As BitmapPreviewForm
    Friend WithEvents trwTagViewer As TreeView
    Friend WithEvents lblMN As Label
    Friend WithEvents lblMM As Label
    Friend WithEvents lblBitmapName As Label
    Friend WithEvents txtFilename As TextBox
    Friend WithEvents grpHaloBitmaps As GroupBox
    Friend WithEvents btnInjectRawModel As Button
    Friend WithEvents cmbInfoTagType As ComboBox
    Friend WithEvents btnSaveModel As Button
    Friend WithEvents btnInjectBsp As Button
    Friend WithEvents grpBitmapEditor As GroupBox
    Friend WithEvents fdlgOpenMap As OpenFileDialog
    Friend WithEvents dlgSaveMap As SaveFileDialog
    Friend WithEvents mnuFileOpen As MenuItem
    Friend WithEvents lblTC As Label
    Friend WithEvents lblIO As Label
    Friend WithEvents btnInjectChunk As System.Windows.Forms.Button
    Friend WithEvents btnSaveChunk As System.Windows.Forms.Button
    Friend WithEvents lblRandomBox As Label
    Friend WithEvents txtMO As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents lblMS As Label
    Friend WithEvents lblMO As Label
    Friend WithEvents btnSaveSubmap As System.Windows.Forms.Button
    Friend WithEvents txtBitmapOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtTI As System.Windows.Forms.TextBox
    Friend WithEvents lblTTC As Label
    Friend WithEvents lblSIO As Label
    Friend WithEvents lblTI As Label
    Friend WithEvents lblMDO As Label
    Friend WithEvents lblCRC As Label
    Friend WithEvents mnuCompiler As MenuItem
    Friend WithEvents grpPlugin As GroupBox
    Friend WithEvents btnPluginInfo As Button
    Friend WithEvents mnuNullAll As MenuItem
    Friend WithEvents txtBspMagic As TextBox
    Friend WithEvents radReflexive As RadioButton
    Friend WithEvents mnuShiftStrings As MenuItem
    Friend WithEvents chkRecursive As CheckBox
    Friend WithEvents mnuAlphabetize As MenuItem
    Friend WithEvents folderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents mnuBetaStuff As MenuItem
    Friend WithEvents mnuResources As MenuItem
    Friend WithEvents xpcHaloData As XPanderControl.XPander
    Friend WithEvents xpcUseless As XPanderControl.XPander
    Friend WithEvents xpcRawData As XPanderControl.XPander
    Friend WithEvents xpcMapInfo As XPanderControl.XPander
    Friend WithEvents xpcTagInfo As XPanderControl.XPander
    Friend WithEvents xplLeft As XPanderControl.XPanderList
    Friend WithEvents mnuSortBy As MenuItem
    Friend WithEvents xpcMetaScanner As XPanderControl.XPander
    Friend WithEvents radLoneID As RadioButton
    Friend WithEvents radDependency As RadioButton
    Friend WithEvents xpcMetaFunctions As XPanderControl.XPander
    Friend WithEvents grpBitmapLod As GroupBox
    Friend WithEvents txtSoundOffset As TextBox
    Friend WithEvents lblBspOffset As Label
    Friend WithEvents txtSoundSize As TextBox
    Friend WithEvents mnuMain As MainMenu
    Friend WithEvents lblBitmapSize As Label
    Friend WithEvents btnSaveMeta As Button
    Friend WithEvents txtBspSize As TextBox
    Friend WithEvents mnuExportStructureXml As MenuItem
    Friend WithEvents lblSoundFormat As Label
    Friend WithEvents btnInjectMeta As Button
    Friend WithEvents cmbSwapTag As ComboBox
    Friend WithEvents cmbSwapName As ComboBox
    Friend WithEvents lstDependency As ListView
    Friend WithEvents clmDependencyName As ColumnHeader
    Friend WithEvents clmDependencyType As ColumnHeader
    Friend WithEvents grpModelEditor As GroupBox
    Friend WithEvents btnSaveBitmapLod As Button
    Friend WithEvents btnEditBitmap As Button
    Friend WithEvents grpBitmapProperties As GroupBox
    Friend WithEvents lblBitmapLod As Label
    Friend WithEvents mnuVE As MenuItem
    Friend WithEvents btnPlaySound As Button
    Friend WithEvents btnSaveSound As Button
    Friend WithEvents btnInjectSound As Button
    Friend WithEvents btnSaveTexture As Button
    Friend WithEvents trwBitmaps As TreeView
    Friend WithEvents picBitmap As PictureBox
    Friend WithEvents grpSoundProperties As GroupBox
    Friend WithEvents btnSaveTagInfo As Button
    Friend WithEvents lblSoundName As Label
    Friend WithEvents lblSoundMap As Label
    Friend WithEvents lblCombinedSize As Label
    Friend WithEvents txtMS As TextBox
#End Region
#Region " Central Data "


#Region "Variables"
    ''' <summary>
    ''' The currently loaded map; the constructor treats an empty MapFile after LoadMap as no map
    ''' loaded.
    ''' </summary>
    Public Map As HaloMapStruct
    Public SelectedTagIndex As Integer
    Private _isInitialized As Boolean = True

    Dim _cachedMap As HaloMapStruct

    Dim _libraryCount As Integer

    Dim _libraries() As LibraryEntry

    Dim _libraryPanes() As TD.Eyefinder.NavigationPane

    ''' <summary>
    ''' Created at field initialization, so the object already exists when the constructor sets its
    ''' properties.
    ''' </summary>
    Dim RecentFiles As New Functions.RecentFile

    ''' <summary>
    ''' An array declared without a size is Nothing until something assigns it.
    ''' </summary>
    Public RecentMenuItems() As MenuItem

    Dim Bitmaps As New BspCollection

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

    ''' <summary>
    ''' PluginCount defaults to 0 and the plugin arrays default to Nothing until they are filled.
    ''' </summary>
    Dim PluginCount As Integer
    Private Plugins() As PluginEntry
    Private _pluginLabels() As Label
    Private _pluginTextBoxes() As TextBox

#End Region
#End Region

    ''' <summary>
    ''' Disposed in Dispose; it is only released there if it has been assigned.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

    Sub New()
        MyBase.New()
        InitializeComponent()
        ' The field initializer gave this a new Object, but this line resets it, so after
        ' construction no plugin is loaded.
        _loadedPlugin = Nothing

        Dim renderer As TD.Eyefinder.Office2003Renderer
        ' CType throws InvalidCastException if the renderer is not an Office2003Renderer.
        renderer = CType(GetRightNavigationBar().Renderer, TD.Eyefinder.Office2003Renderer)
        ' The color scheme is set before BackColor is read below, so the copied pane color belongs
        ' to the silver scheme.
        renderer.ColorScheme = TD.Eyefinder.Office2003Renderer.Office2003ColorScheme.Silver
        ' Invalidate(True) repaints the bar together with its child controls, so the new scheme
        ' shows at once.
        GetRightNavigationBar().Invalidate(True)
        GetRightNavigationBar().BackColor = renderer.PaneBackgroundColor1

        ' Icons are added in a fixed order, giving image indices 0 to 3 (folder, gear, cd,
        ' pencil); any tree node's ImageIndex depends on this order. New Bitmap throws if a path
        ' cannot be loaded as an image, which ends construction.
        Dim images As New ImageList()

        images.Images.Add(New Bitmap(Application.StartupPath + "/Data/Images/folder.ico"))
        images.Images.Add(New Bitmap(Application.StartupPath + "/Data/Images/pgear.ico"))
        images.Images.Add(New Bitmap(Application.StartupPath + "/Data/Images/pcd.ico"))
        images.Images.Add(New Bitmap(Application.StartupPath + "/Data/Images/ppencil.ico"))

        ' After this assignment, tree nodes can refer to the icons by index.
        trwTagViewer.ImageList = images

        ' Library setup runs in four steps, in this sequence: list, resolve names, create
        ' instances, then build navigation panes.
        LoadLibraryList()
        ResolveLibraryNames()

        CreateLibraryInstances()
        BuildNavigationPanes()


        ' Both properties are set before the menu rebuild call below. The session value is passed
        ' as a string.
        RecentFiles.Application_Name = "ADI"
        RecentFiles.Session_ID = CStr(619259)
        RebuildRecentFilesMenu()

        Dim commands As String()
        ' GetCommandLineArgs puts the executable path at index 0, so a length of 2 means exactly
        ' one user argument. For example, "editor.exe c:\maps\a.map" gives commands(1) =
        ' "c:\maps\a.map". With no arguments, or with two or more, nothing is loaded.
        commands = Environment.GetCommandLineArgs()
        If commands.Length = 2 Then
            ' DoEvents pumps pending messages so the wait cursor can take effect before LoadMap
            ' holds the thread.
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            LoadMap(commands(1), False)
            ' On a failed load, the cursor is restored and the constructor ends early. The title
            ' and menu visibility then stay as the designer left them.
            If Map.MapFile = "" Then Cursor = Cursors.Default : Exit Sub
            ' The window title takes the loaded map's Title.
            Text = "ADI: " + Map.Title
            ' This is shown for every format once a map is loaded from the command line. It is
            ' shown first: on Mono, showing a menu shows all its items too.
            GetToolsMenuItem().Visible = True

            ' Only this format value turns the extra menus on. Every other format goes to the Else
            ' branch.
            If Map.Format = HaloMapStruct.HaloFormat.Halo2 Then
                ' For a Halo2 map, this item is shown only when the string table is not shifted.
                ' Otherwise it keeps whatever visibility it already had.
                If Not IsStringTableShifted() Then
                    mnuShiftStrings.Visible = True
                End If
                mnuCompiler.Visible = True
                GetBlueGuerillaMenuItem().Visible = True
                mnuBetaStuff.Visible = True
                GetTechnicalStuffMenuItem().Visible = True
                GetDebugStuffMenuItem().Visible = True

            Else
                mnuShiftStrings.Visible = False
                mnuCompiler.Visible = False
                GetBlueGuerillaMenuItem().Visible = False
                mnuBetaStuff.Visible = False
                GetTechnicalStuffMenuItem().Visible = False
                GetDebugStuffMenuItem().Visible = False
            End If

            ' The cursor is restored here on the success path; the failure path restores it at the
            ' early exit.
            Cursor = Cursors.Default
        End If

    End Sub


    ''' <summary>
    ''' When disposing is True (an explicit Dispose call), the component container is released as
    ''' well. From a finalizer, only the base form's cleanup runs, and MyBase.Dispose runs in both
    ''' cases.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
