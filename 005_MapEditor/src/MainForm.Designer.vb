Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainForm))
        Me.navRight = New TD.Eyefinder.NavigationBar()
        Me.panMetaScanner = New TD.Eyefinder.NavigationPane()
        Me.xpcMetaScanner = New XPanderControl.XPander()
        Me.radScriptReference = New System.Windows.Forms.RadioButton()
        Me.radReflexive = New System.Windows.Forms.RadioButton()
        Me.btnSwap = New System.Windows.Forms.Button()
        Me.cmbSwapName = New System.Windows.Forms.ComboBox()
        Me.cmbSwapTag = New System.Windows.Forms.ComboBox()
        Me.lstDependency = New System.Windows.Forms.ListView()
        Me.clmDependencyType = New System.Windows.Forms.ColumnHeader()
        Me.clmDependencyName = New System.Windows.Forms.ColumnHeader()
        Me.mnuDependency = New System.Windows.Forms.ContextMenu()
        Me.mnuFind = New System.Windows.Forms.MenuItem()
        Me.mnuNull = New System.Windows.Forms.MenuItem()
        Me.mnuNullAll = New System.Windows.Forms.MenuItem()
        Me.mnuDefuck = New System.Windows.Forms.MenuItem()
        Me.mnuAdvReflexive = New System.Windows.Forms.MenuItem()
        Me.mnuDepSep1 = New System.Windows.Forms.MenuItem()
        Me.mnuInvsDepMode = New System.Windows.Forms.MenuItem()
        Me.radLoneID = New System.Windows.Forms.RadioButton()
        Me.radDependency = New System.Windows.Forms.RadioButton()
        Me.panRawData = New TD.Eyefinder.NavigationPane()
        Me.xpcHaloData = New XPanderControl.XPander()
        Me.grpHaloBitmaps = New System.Windows.Forms.GroupBox()
        Me.xpcRawData = New XPanderControl.XPander()
        Me.grpSoundEditor = New System.Windows.Forms.GroupBox()
        Me.btnPlaySound = New System.Windows.Forms.Button()
        Me.btnInjectChunk = New System.Windows.Forms.Button()
        Me.btnSaveChunk = New System.Windows.Forms.Button()
        Me.trwSoundChunks = New System.Windows.Forms.TreeView()
        Me.chkAttachHeader = New System.Windows.Forms.CheckBox()
        Me.btnInjectSound = New System.Windows.Forms.Button()
        Me.lblSoundName = New System.Windows.Forms.Label()
        Me.btnSaveSound = New System.Windows.Forms.Button()
        Me.wmpSound = New AxMediaPlayer.AxMediaPlayer()
        Me.grpSoundProperties = New System.Windows.Forms.GroupBox()
        Me.lblCombinedSize = New System.Windows.Forms.Label()
        Me.lblSoundMap = New System.Windows.Forms.Label()
        Me.lblSoundOffset = New System.Windows.Forms.Label()
        Me.lblSoundSize = New System.Windows.Forms.Label()
        Me.txtSoundOffset = New System.Windows.Forms.TextBox()
        Me.txtSoundSize = New System.Windows.Forms.TextBox()
        Me.lblSoundFormat = New System.Windows.Forms.Label()
        Me.lblSoundChannels = New System.Windows.Forms.Label()
        Me.grpBspEditor = New System.Windows.Forms.GroupBox()
        Me.txtBspOffset = New System.Windows.Forms.TextBox()
        Me.lblBspOffset = New System.Windows.Forms.Label()
        Me.txtBspSize = New System.Windows.Forms.TextBox()
        Me.lblBspSize = New System.Windows.Forms.Label()
        Me.btnInjectBsp = New System.Windows.Forms.Button()
        Me.txtBspMagic = New System.Windows.Forms.TextBox()
        Me.lblBspMagic = New System.Windows.Forms.Label()
        Me.grpModelEditor = New System.Windows.Forms.GroupBox()
        Me.btnInjectRawModel = New System.Windows.Forms.Button()
        Me.btnSaveModel = New System.Windows.Forms.Button()
        Me.grpBitmapEditor = New System.Windows.Forms.GroupBox()
        Me.chkBitmapEoF = New System.Windows.Forms.CheckBox()
        Me.grpBitmapLod = New System.Windows.Forms.GroupBox()
        Me.btnSaveBitmapLod = New System.Windows.Forms.Button()
        Me.lblBitmapLod = New System.Windows.Forms.Label()
        Me.sldBitmapLod = New System.Windows.Forms.TrackBar()
        Me.btnEditBitmap = New System.Windows.Forms.Button()
        Me.lblBitmapProperties = New System.Windows.Forms.Label()
        Me.btnInjectTexture = New System.Windows.Forms.Button()
        Me.btnSaveTexture = New System.Windows.Forms.Button()
        Me.btnInjectBitmap = New System.Windows.Forms.Button()
        Me.btnSaveBitmap = New System.Windows.Forms.Button()
        Me.trwBitmaps = New System.Windows.Forms.TreeView()
        Me.picBitmap = New System.Windows.Forms.PictureBox()
        Me.grpBitmapProperties = New System.Windows.Forms.GroupBox()
        Me.btnSaveBitmapInfo = New System.Windows.Forms.Button()
        Me.lblBitmapMap = New System.Windows.Forms.Label()
        Me.lblBitmapSize = New System.Windows.Forms.Label()
        Me.lblBitmapOffset = New System.Windows.Forms.Label()
        Me.txtBitmapSize = New System.Windows.Forms.TextBox()
        Me.txtBitmapOffset = New System.Windows.Forms.TextBox()
        Me.lblBitmapName = New System.Windows.Forms.Label()
        Me.btnInjectSubmap = New System.Windows.Forms.Button()
        Me.btnSaveSubmap = New System.Windows.Forms.Button()
        Me.panTagEditor = New TD.Eyefinder.NavigationPane()
        Me.xpcUseless = New XPanderControl.XPander()
        Me.grpPlugin = New System.Windows.Forms.GroupBox()
        Me.btnPluginInfo = New System.Windows.Forms.Button()
        Me.btnSavePlugin = New System.Windows.Forms.Button()
        Me.panMetaFunctions = New TD.Eyefinder.NavigationPane()
        Me.xpcMetaFunctions = New XPanderControl.XPander()
        Me.chkRecursive = New System.Windows.Forms.CheckBox()
        Me.btnInjectMeta = New System.Windows.Forms.Button()
        Me.btnSaveMeta = New System.Windows.Forms.Button()
        Me.lblRandomBox = New System.Windows.Forms.Label()
        Me.panInformation = New TD.Eyefinder.NavigationPane()
        Me.xplLeft = New XPanderControl.XPanderList()
        Me.xpcTagInfo = New XPanderControl.XPander()
        Me.txtTI = New System.Windows.Forms.TextBox()
        Me.txtMS = New System.Windows.Forms.TextBox()
        Me.lblTI = New System.Windows.Forms.Label()
        Me.lblMS = New System.Windows.Forms.Label()
        Me.lblMO = New System.Windows.Forms.Label()
        Me.txtMO = New System.Windows.Forms.TextBox()
        Me.btnSaveTagInfo = New System.Windows.Forms.Button()
        Me.cmbInfoTagType = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtFilename = New System.Windows.Forms.TextBox()
        Me.lblFilename = New System.Windows.Forms.Label()
        Me.xpcMapInfo = New XPanderControl.XPander()
        Me.lblMDO = New System.Windows.Forms.Label()
        Me.lblSIO = New System.Windows.Forms.Label()
        Me.lblIO = New System.Windows.Forms.Label()
        Me.lblTTC = New System.Windows.Forms.Label()
        Me.lblTC = New System.Windows.Forms.Label()
        Me.lblMM = New System.Windows.Forms.Label()
        Me.lblCRC = New System.Windows.Forms.Label()
        Me.lblMN = New System.Windows.Forms.Label()
        Me.trwTagViewer = New System.Windows.Forms.TreeView()
        Me.fdlgOpenMap = New System.Windows.Forms.OpenFileDialog()
        Me.dlgSaveMap = New System.Windows.Forms.SaveFileDialog()
        Me.mnuMain = New System.Windows.Forms.MainMenu()
        Me.mnuFile = New System.Windows.Forms.MenuItem()
        Me.mnuFileOpen = New System.Windows.Forms.MenuItem()
        Me.mnuFileClose = New System.Windows.Forms.MenuItem()
        Me.mnuFileSep1 = New System.Windows.Forms.MenuItem()
        Me.mnuFileSep2 = New System.Windows.Forms.MenuItem()
        Me.mnuFileExit = New System.Windows.Forms.MenuItem()
        Me.mnuTools = New System.Windows.Forms.MenuItem()
        Me.mnuChecksums = New System.Windows.Forms.MenuItem()
        Me.mnuShiftStrings = New System.Windows.Forms.MenuItem()
        Me.mnuToolsSep1 = New System.Windows.Forms.MenuItem()
        Me.mnuCompiler = New System.Windows.Forms.MenuItem()
        Me.mnuBlueGuerilla = New System.Windows.Forms.MenuItem()
        Me.mnuBetaStuff = New System.Windows.Forms.MenuItem()
        Me.mnuVE = New System.Windows.Forms.MenuItem()
        Me.mnuXapien = New System.Windows.Forms.MenuItem()
        Me.mnuBetaSep1 = New System.Windows.Forms.MenuItem()
        Me.mnuRebuildMap = New System.Windows.Forms.MenuItem()
        Me.mnuMicrosoft = New System.Windows.Forms.MenuItem()
        Me.mnuSSE = New System.Windows.Forms.MenuItem()
        Me.mnuZeroPad = New System.Windows.Forms.MenuItem()
        Me.mnuFindLocation = New System.Windows.Forms.MenuItem()
        Me.mnuMsSep1 = New System.Windows.Forms.MenuItem()
        Me.mnuExportStructureXml = New System.Windows.Forms.MenuItem()
        Me.mnuReReference = New System.Windows.Forms.MenuItem()
        Me.mnuAddRawToEnd = New System.Windows.Forms.MenuItem()
        Me.mnuDebug = New System.Windows.Forms.MenuItem()
        Me.mnuDumpMemory = New System.Windows.Forms.MenuItem()
        Me.mnuView = New System.Windows.Forms.MenuItem()
        Me.mnuAlphabetize = New System.Windows.Forms.MenuItem()
        Me.mnuSortBy = New System.Windows.Forms.MenuItem()
        Me.mnuSbTagType = New System.Windows.Forms.MenuItem()
        Me.mnuSbFolders = New System.Windows.Forms.MenuItem()
        Me.mnuResources = New System.Windows.Forms.MenuItem()
        Me.mnuInconsistancies = New System.Windows.Forms.MenuItem()
        Me.mnuResourcesSep1 = New System.Windows.Forms.MenuItem()
        Me.mnuDefaultEditor = New System.Windows.Forms.MenuItem()
        Me.mnuAbout = New System.Windows.Forms.MenuItem()
        Me.folderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.splMain = New System.Windows.Forms.Splitter()
        Me.navRight.SuspendLayout()
        Me.panMetaScanner.SuspendLayout()
        Me.xpcMetaScanner.SuspendLayout()
        Me.panRawData.SuspendLayout()
        Me.xpcHaloData.SuspendLayout()
        Me.xpcRawData.SuspendLayout()
        Me.grpSoundEditor.SuspendLayout()
        CType(Me.wmpSound, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSoundProperties.SuspendLayout()
        Me.grpBspEditor.SuspendLayout()
        Me.grpModelEditor.SuspendLayout()
        Me.grpBitmapEditor.SuspendLayout()
        Me.grpBitmapLod.SuspendLayout()
        CType(Me.sldBitmapLod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpBitmapProperties.SuspendLayout()
        Me.panTagEditor.SuspendLayout()
        Me.xpcUseless.SuspendLayout()
        Me.grpPlugin.SuspendLayout()
        Me.panMetaFunctions.SuspendLayout()
        Me.xpcMetaFunctions.SuspendLayout()
        Me.panInformation.SuspendLayout()
        Me.xplLeft.SuspendLayout()
        Me.xpcTagInfo.SuspendLayout()
        Me.xpcMapInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'navRight
        '
        Me.navRight.BackColor = System.Drawing.Color.MediumTurquoise
        Me.navRight.Controls.Add(Me.panMetaScanner)
        Me.navRight.Controls.Add(Me.panRawData)
        Me.navRight.Controls.Add(Me.panTagEditor)
        Me.navRight.Controls.Add(Me.panMetaFunctions)
        Me.navRight.Controls.Add(Me.panInformation)
        Me.navRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.navRight.HeaderFont = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.navRight.Location = New System.Drawing.Point(400, 0)
        Me.navRight.Name = "navRight"
        Me.navRight.PaneFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.navRight.SelectedPane = Me.panInformation
        Me.navRight.Size = New System.Drawing.Size(394, 569)
        Me.navRight.TabIndex = 0
        '
        'panMetaScanner
        '
        Me.panMetaScanner.BackColor = System.Drawing.Color.Transparent
        Me.panMetaScanner.Controls.Add(Me.xpcMetaScanner)
        Me.panMetaScanner.LargeImage = CType(resources.GetObject("panMetaScanner.LargeImage"), System.Drawing.Image)
        Me.panMetaScanner.Location = New System.Drawing.Point(1, 26)
        Me.panMetaScanner.Name = "panMetaScanner"
        Me.panMetaScanner.Size = New System.Drawing.Size(392, 496)
        Me.panMetaScanner.TabIndex = 0
        Me.panMetaScanner.Text = "Meta Scanner"
        '
        'xpcMetaScanner
        '
        Me.xpcMetaScanner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpcMetaScanner.Anchored = False
        Me.xpcMetaScanner.Animated = False
        Me.xpcMetaScanner.AnimationTime = 100
        Me.xpcMetaScanner.BackColor = System.Drawing.Color.Transparent
        Me.xpcMetaScanner.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.xpcMetaScanner.CanToggle = False
        Me.xpcMetaScanner.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.xpcMetaScanner.CaptionStyle = XPanderControl.XPander.CaptionStyleEnum.Normal
        Me.xpcMetaScanner.CaptionText = "Meta Scanner"
        Me.xpcMetaScanner.ChevronStyle = XPanderControl.XPander.ChevronStyleEnum.Normal
        Me.xpcMetaScanner.CollapsedHighlightImage = CType(resources.GetObject("xpcMetaScanner.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcMetaScanner.CollapsedImage = CType(resources.GetObject("xpcMetaScanner.CollapsedImage"), System.Drawing.Bitmap)
        Me.xpcMetaScanner.Controls.Add(Me.radScriptReference)
        Me.xpcMetaScanner.Controls.Add(Me.radReflexive)
        Me.xpcMetaScanner.Controls.Add(Me.btnSwap)
        Me.xpcMetaScanner.Controls.Add(Me.cmbSwapName)
        Me.xpcMetaScanner.Controls.Add(Me.cmbSwapTag)
        Me.xpcMetaScanner.Controls.Add(Me.lstDependency)
        Me.xpcMetaScanner.Controls.Add(Me.radLoneID)
        Me.xpcMetaScanner.Controls.Add(Me.radDependency)
        Me.xpcMetaScanner.DockPadding.Top = 25
        Me.xpcMetaScanner.ExpandedHighlightImage = CType(resources.GetObject("xpcMetaScanner.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcMetaScanner.ExpandedImage = CType(resources.GetObject("xpcMetaScanner.ExpandedImage"), System.Drawing.Bitmap)
        Me.xpcMetaScanner.Location = New System.Drawing.Point(8, 8)
        Me.xpcMetaScanner.Name = "xpcMetaScanner"
        Me.xpcMetaScanner.ShowTooltips = True
        Me.xpcMetaScanner.Size = New System.Drawing.Size(378, 480)
        Me.xpcMetaScanner.TabIndex = 4
        Me.xpcMetaScanner.Tag = 2
        Me.xpcMetaScanner.TooltipText = Nothing
        '
        'radScriptReference
        '
        Me.radScriptReference.Appearance = System.Windows.Forms.Appearance.Button
        Me.radScriptReference.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.radScriptReference.Font = New System.Drawing.Font("Verdana", 7.75!)
        Me.radScriptReference.Location = New System.Drawing.Point(280, 448)
        Me.radScriptReference.Name = "radScriptReference"
        Me.radScriptReference.Size = New System.Drawing.Size(88, 24)
        Me.radScriptReference.TabIndex = 14
        Me.radScriptReference.Text = "String Indices"
        Me.radScriptReference.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'radReflexive
        '
        Me.radReflexive.Appearance = System.Windows.Forms.Appearance.Button
        Me.radReflexive.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.radReflexive.Font = New System.Drawing.Font("Verdana", 7.75!)
        Me.radReflexive.Location = New System.Drawing.Point(192, 448)
        Me.radReflexive.Name = "radReflexive"
        Me.radReflexive.Size = New System.Drawing.Size(80, 24)
        Me.radReflexive.TabIndex = 13
        Me.radReflexive.Text = "Reflexive"
        Me.radReflexive.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSwap
        '
        Me.btnSwap.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSwap.Location = New System.Drawing.Point(8, 418)
        Me.btnSwap.Name = "btnSwap"
        Me.btnSwap.Size = New System.Drawing.Size(360, 23)
        Me.btnSwap.TabIndex = 12
        Me.btnSwap.Text = "Swap"
        Me.btnSwap.Visible = False
        '
        'cmbSwapName
        '
        Me.cmbSwapName.Location = New System.Drawing.Point(80, 392)
        Me.cmbSwapName.Name = "cmbSwapName"
        Me.cmbSwapName.Size = New System.Drawing.Size(288, 21)
        Me.cmbSwapName.Sorted = True
        Me.cmbSwapName.TabIndex = 11
        Me.cmbSwapName.Visible = False
        '
        'cmbSwapTag
        '
        Me.cmbSwapTag.Location = New System.Drawing.Point(8, 392)
        Me.cmbSwapTag.Name = "cmbSwapTag"
        Me.cmbSwapTag.Size = New System.Drawing.Size(72, 21)
        Me.cmbSwapTag.Sorted = True
        Me.cmbSwapTag.TabIndex = 10
        Me.cmbSwapTag.Visible = False
        '
        'lstDependency
        '
        Me.lstDependency.AutoArrange = False
        Me.lstDependency.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstDependency.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmDependencyType, Me.clmDependencyName})
        Me.lstDependency.ContextMenu = Me.mnuDependency
        Me.lstDependency.Location = New System.Drawing.Point(8, 37)
        Me.lstDependency.Name = "lstDependency"
        Me.lstDependency.Size = New System.Drawing.Size(360, 347)
        Me.lstDependency.TabIndex = 9
        Me.lstDependency.View = System.Windows.Forms.View.List
        Me.lstDependency.Visible = False
        '
        'clmDependencyType
        '
        Me.clmDependencyType.Text = "Tag Type"
        Me.clmDependencyType.Width = 72
        '
        'clmDependencyName
        '
        Me.clmDependencyName.Text = "Tag Name"
        Me.clmDependencyName.Width = 200
        '
        'mnuDependency
        '
        Me.mnuDependency.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFind, Me.mnuNull, Me.mnuNullAll, Me.mnuDefuck, Me.mnuAdvReflexive, Me.mnuDepSep1, Me.mnuInvsDepMode})
        '
        'mnuFind
        '
        Me.mnuFind.Index = 0
        Me.mnuFind.Text = "Find"
        '
        'mnuNull
        '
        Me.mnuNull.Index = 1
        Me.mnuNull.Text = "Null Out"
        '
        'mnuNullAll
        '
        Me.mnuNullAll.Index = 2
        Me.mnuNullAll.Text = "Null All Unreferenced"
        '
        'mnuDefuck
        '
        Me.mnuDefuck.Index = 3
        Me.mnuDefuck.Text = "De-Fuck Interflexives"
        '
        'mnuAdvReflexive
        '
        Me.mnuAdvReflexive.Index = 4
        Me.mnuAdvReflexive.Text = "Advanced Reflexive Data"
        '
        'mnuDepSep1
        '
        Me.mnuDepSep1.Index = 5
        Me.mnuDepSep1.Text = "-"
        '
        'mnuInvsDepMode
        '
        Me.mnuInvsDepMode.Index = 6
        Me.mnuInvsDepMode.Text = "Inverse Dependency Mode"
        '
        'radLoneID
        '
        Me.radLoneID.Appearance = System.Windows.Forms.Appearance.Button
        Me.radLoneID.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.radLoneID.Font = New System.Drawing.Font("Verdana", 7.75!)
        Me.radLoneID.Location = New System.Drawing.Point(104, 448)
        Me.radLoneID.Name = "radLoneID"
        Me.radLoneID.Size = New System.Drawing.Size(80, 24)
        Me.radLoneID.TabIndex = 8
        Me.radLoneID.Text = "LoneID"
        Me.radLoneID.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'radDependency
        '
        Me.radDependency.Appearance = System.Windows.Forms.Appearance.Button
        Me.radDependency.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.radDependency.Font = New System.Drawing.Font("Verdana", 7.75!)
        Me.radDependency.Location = New System.Drawing.Point(8, 448)
        Me.radDependency.Name = "radDependency"
        Me.radDependency.Size = New System.Drawing.Size(88, 24)
        Me.radDependency.TabIndex = 7
        Me.radDependency.Text = "Dependency"
        Me.radDependency.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'panRawData
        '
        Me.panRawData.BackColor = System.Drawing.Color.Transparent
        Me.panRawData.Controls.Add(Me.xpcHaloData)
        Me.panRawData.Controls.Add(Me.xpcRawData)
        Me.panRawData.LargeImage = CType(resources.GetObject("panRawData.LargeImage"), System.Drawing.Image)
        Me.panRawData.Location = New System.Drawing.Point(1, 26)
        Me.panRawData.Name = "panRawData"
        Me.panRawData.Size = New System.Drawing.Size(392, 496)
        Me.panRawData.TabIndex = 1
        Me.panRawData.Text = "Raw Data Editor"
        '
        'xpcHaloData
        '
        Me.xpcHaloData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpcHaloData.Anchored = False
        Me.xpcHaloData.Animated = False
        Me.xpcHaloData.AnimationTime = 100
        Me.xpcHaloData.BackColor = System.Drawing.Color.Transparent
        Me.xpcHaloData.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.xpcHaloData.CanToggle = False
        Me.xpcHaloData.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.xpcHaloData.CaptionStyle = XPanderControl.XPander.CaptionStyleEnum.Normal
        Me.xpcHaloData.CaptionText = "Halo Data Editor"
        Me.xpcHaloData.ChevronStyle = XPanderControl.XPander.ChevronStyleEnum.Normal
        Me.xpcHaloData.CollapsedHighlightImage = CType(resources.GetObject("xpcHaloData.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcHaloData.CollapsedImage = CType(resources.GetObject("xpcHaloData.CollapsedImage"), System.Drawing.Bitmap)
        Me.xpcHaloData.Controls.Add(Me.grpHaloBitmaps)
        Me.xpcHaloData.DockPadding.Top = 25
        Me.xpcHaloData.ExpandedHighlightImage = CType(resources.GetObject("xpcHaloData.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcHaloData.ExpandedImage = CType(resources.GetObject("xpcHaloData.ExpandedImage"), System.Drawing.Bitmap)
        Me.xpcHaloData.Location = New System.Drawing.Point(8, 8)
        Me.xpcHaloData.Name = "xpcHaloData"
        Me.xpcHaloData.ShowTooltips = True
        Me.xpcHaloData.Size = New System.Drawing.Size(378, 480)
        Me.xpcHaloData.TabIndex = 5
        Me.xpcHaloData.Tag = 0
        Me.xpcHaloData.TooltipText = Nothing
        Me.xpcHaloData.Visible = False
        '
        'grpHaloBitmaps
        '
        Me.grpHaloBitmaps.Location = New System.Drawing.Point(8, 32)
        Me.grpHaloBitmaps.Name = "grpHaloBitmaps"
        Me.grpHaloBitmaps.Size = New System.Drawing.Size(360, 440)
        Me.grpHaloBitmaps.TabIndex = 0
        Me.grpHaloBitmaps.TabStop = False
        Me.grpHaloBitmaps.Text = "Bitmap Editor"
        Me.grpHaloBitmaps.Visible = False
        '
        'xpcRawData
        '
        Me.xpcRawData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpcRawData.Anchored = False
        Me.xpcRawData.Animated = False
        Me.xpcRawData.AnimationTime = 100
        Me.xpcRawData.BackColor = System.Drawing.Color.Transparent
        Me.xpcRawData.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.xpcRawData.CanToggle = False
        Me.xpcRawData.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.xpcRawData.CaptionStyle = XPanderControl.XPander.CaptionStyleEnum.Normal
        Me.xpcRawData.CaptionText = "Halo 2 Data Editor"
        Me.xpcRawData.ChevronStyle = XPanderControl.XPander.ChevronStyleEnum.Normal
        Me.xpcRawData.CollapsedHighlightImage = CType(resources.GetObject("xpcRawData.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcRawData.CollapsedImage = CType(resources.GetObject("xpcRawData.CollapsedImage"), System.Drawing.Bitmap)
        Me.xpcRawData.Controls.Add(Me.grpSoundEditor)
        Me.xpcRawData.Controls.Add(Me.grpBspEditor)
        Me.xpcRawData.Controls.Add(Me.grpModelEditor)
        Me.xpcRawData.Controls.Add(Me.grpBitmapEditor)
        Me.xpcRawData.DockPadding.Top = 25
        Me.xpcRawData.ExpandedHighlightImage = CType(resources.GetObject("xpcRawData.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcRawData.ExpandedImage = CType(resources.GetObject("xpcRawData.ExpandedImage"), System.Drawing.Bitmap)
        Me.xpcRawData.Location = New System.Drawing.Point(8, 8)
        Me.xpcRawData.Name = "xpcRawData"
        Me.xpcRawData.ShowTooltips = True
        Me.xpcRawData.Size = New System.Drawing.Size(378, 552)
        Me.xpcRawData.TabIndex = 5
        Me.xpcRawData.Tag = 0
        Me.xpcRawData.TooltipText = Nothing
        Me.xpcRawData.Visible = False
        '
        'grpSoundEditor
        '
        Me.grpSoundEditor.BackColor = System.Drawing.Color.Transparent
        Me.grpSoundEditor.Controls.Add(Me.btnPlaySound)
        Me.grpSoundEditor.Controls.Add(Me.btnInjectChunk)
        Me.grpSoundEditor.Controls.Add(Me.btnSaveChunk)
        Me.grpSoundEditor.Controls.Add(Me.trwSoundChunks)
        Me.grpSoundEditor.Controls.Add(Me.chkAttachHeader)
        Me.grpSoundEditor.Controls.Add(Me.btnInjectSound)
        Me.grpSoundEditor.Controls.Add(Me.lblSoundName)
        Me.grpSoundEditor.Controls.Add(Me.btnSaveSound)
        Me.grpSoundEditor.Controls.Add(Me.wmpSound)
        Me.grpSoundEditor.Controls.Add(Me.grpSoundProperties)
        Me.grpSoundEditor.Location = New System.Drawing.Point(8, 32)
        Me.grpSoundEditor.Name = "grpSoundEditor"
        Me.grpSoundEditor.Size = New System.Drawing.Size(360, 424)
        Me.grpSoundEditor.TabIndex = 15
        Me.grpSoundEditor.TabStop = False
        Me.grpSoundEditor.Text = "Sound Editor"
        Me.grpSoundEditor.Visible = False
        '
        'btnPlaySound
        '
        Me.btnPlaySound.BackColor = System.Drawing.Color.Transparent
        Me.btnPlaySound.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPlaySound.ForeColor = System.Drawing.Color.Black
        Me.btnPlaySound.Location = New System.Drawing.Point(128, 392)
        Me.btnPlaySound.Name = "btnPlaySound"
        Me.btnPlaySound.Size = New System.Drawing.Size(104, 24)
        Me.btnPlaySound.TabIndex = 8
        Me.btnPlaySound.Text = "Media Player"
        Me.btnPlaySound.Visible = False
        '
        'btnInjectChunk
        '
        Me.btnInjectChunk.BackColor = System.Drawing.Color.Transparent
        Me.btnInjectChunk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInjectChunk.ForeColor = System.Drawing.Color.Black
        Me.btnInjectChunk.Location = New System.Drawing.Point(8, 392)
        Me.btnInjectChunk.Name = "btnInjectChunk"
        Me.btnInjectChunk.Size = New System.Drawing.Size(112, 24)
        Me.btnInjectChunk.TabIndex = 7
        Me.btnInjectChunk.Text = "Inject Chunk"
        Me.btnInjectChunk.Visible = False
        '
        'btnSaveChunk
        '
        Me.btnSaveChunk.BackColor = System.Drawing.Color.Transparent
        Me.btnSaveChunk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveChunk.ForeColor = System.Drawing.Color.Black
        Me.btnSaveChunk.Location = New System.Drawing.Point(8, 232)
        Me.btnSaveChunk.Name = "btnSaveChunk"
        Me.btnSaveChunk.Size = New System.Drawing.Size(168, 24)
        Me.btnSaveChunk.TabIndex = 6
        Me.btnSaveChunk.Text = "Save Chunk"
        Me.btnSaveChunk.Visible = False
        '
        'trwSoundChunks
        '
        Me.trwSoundChunks.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.trwSoundChunks.ImageIndex = -1
        Me.trwSoundChunks.Location = New System.Drawing.Point(8, 280)
        Me.trwSoundChunks.Name = "trwSoundChunks"
        Me.trwSoundChunks.SelectedImageIndex = -1
        Me.trwSoundChunks.Size = New System.Drawing.Size(344, 104)
        Me.trwSoundChunks.TabIndex = 5
        Me.trwSoundChunks.Visible = False
        '
        'chkAttachHeader
        '
        Me.chkAttachHeader.Checked = True
        Me.chkAttachHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAttachHeader.Location = New System.Drawing.Point(48, 264)
        Me.chkAttachHeader.Name = "chkAttachHeader"
        Me.chkAttachHeader.Size = New System.Drawing.Size(272, 16)
        Me.chkAttachHeader.TabIndex = 4
        Me.chkAttachHeader.Text = "Attach ADPCM Header to Files that Need It"
        Me.chkAttachHeader.Visible = False
        '
        'btnInjectSound
        '
        Me.btnInjectSound.BackColor = System.Drawing.Color.Transparent
        Me.btnInjectSound.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInjectSound.ForeColor = System.Drawing.Color.Black
        Me.btnInjectSound.Location = New System.Drawing.Point(240, 392)
        Me.btnInjectSound.Name = "btnInjectSound"
        Me.btnInjectSound.Size = New System.Drawing.Size(112, 24)
        Me.btnInjectSound.TabIndex = 3
        Me.btnInjectSound.Text = "Inject Sound"
        Me.btnInjectSound.Visible = False
        '
        'lblSoundName
        '
        Me.lblSoundName.Location = New System.Drawing.Point(8, 16)
        Me.lblSoundName.Name = "lblSoundName"
        Me.lblSoundName.Size = New System.Drawing.Size(336, 24)
        Me.lblSoundName.TabIndex = 1
        Me.lblSoundName.Text = "No Sound Selected"
        Me.lblSoundName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSoundName.Visible = False
        '
        'btnSaveSound
        '
        Me.btnSaveSound.BackColor = System.Drawing.Color.Transparent
        Me.btnSaveSound.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveSound.ForeColor = System.Drawing.Color.Black
        Me.btnSaveSound.Location = New System.Drawing.Point(184, 232)
        Me.btnSaveSound.Name = "btnSaveSound"
        Me.btnSaveSound.Size = New System.Drawing.Size(168, 24)
        Me.btnSaveSound.TabIndex = 0
        Me.btnSaveSound.Text = "Save Sound"
        Me.btnSaveSound.Visible = False
        '
        'wmpSound
        '
        Me.wmpSound.ContainingControl = Me
        Me.wmpSound.Location = New System.Drawing.Point(8, 48)
        Me.wmpSound.Name = "wmpSound"
        Me.wmpSound.OcxState = CType(resources.GetObject("wmpSound.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wmpSound.Size = New System.Drawing.Size(344, 176)
        Me.wmpSound.TabIndex = 9
        Me.wmpSound.Visible = False
        '
        'grpSoundProperties
        '
        Me.grpSoundProperties.Controls.Add(Me.lblCombinedSize)
        Me.grpSoundProperties.Controls.Add(Me.lblSoundMap)
        Me.grpSoundProperties.Controls.Add(Me.lblSoundOffset)
        Me.grpSoundProperties.Controls.Add(Me.lblSoundSize)
        Me.grpSoundProperties.Controls.Add(Me.txtSoundOffset)
        Me.grpSoundProperties.Controls.Add(Me.txtSoundSize)
        Me.grpSoundProperties.Controls.Add(Me.lblSoundFormat)
        Me.grpSoundProperties.Controls.Add(Me.lblSoundChannels)
        Me.grpSoundProperties.Location = New System.Drawing.Point(8, 48)
        Me.grpSoundProperties.Name = "grpSoundProperties"
        Me.grpSoundProperties.Size = New System.Drawing.Size(344, 176)
        Me.grpSoundProperties.TabIndex = 2
        Me.grpSoundProperties.TabStop = False
        Me.grpSoundProperties.Text = "Properties"
        Me.grpSoundProperties.Visible = False
        '
        'lblCombinedSize
        '
        Me.lblCombinedSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCombinedSize.Location = New System.Drawing.Point(176, 16)
        Me.lblCombinedSize.Name = "lblCombinedSize"
        Me.lblCombinedSize.Size = New System.Drawing.Size(160, 24)
        Me.lblCombinedSize.TabIndex = 10
        Me.lblCombinedSize.Text = "Total Size: "
        Me.lblCombinedSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCombinedSize.Visible = False
        '
        'lblSoundMap
        '
        Me.lblSoundMap.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSoundMap.Location = New System.Drawing.Point(8, 80)
        Me.lblSoundMap.Name = "lblSoundMap"
        Me.lblSoundMap.Size = New System.Drawing.Size(328, 24)
        Me.lblSoundMap.TabIndex = 9
        Me.lblSoundMap.Text = "Map: "
        Me.lblSoundMap.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSoundMap.Visible = False
        '
        'lblSoundOffset
        '
        Me.lblSoundOffset.Location = New System.Drawing.Point(8, 144)
        Me.lblSoundOffset.Name = "lblSoundOffset"
        Me.lblSoundOffset.Size = New System.Drawing.Size(72, 16)
        Me.lblSoundOffset.TabIndex = 8
        Me.lblSoundOffset.Text = "Chunk Offset"
        Me.lblSoundOffset.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblSoundOffset.Visible = False
        '
        'lblSoundSize
        '
        Me.lblSoundSize.Location = New System.Drawing.Point(8, 112)
        Me.lblSoundSize.Name = "lblSoundSize"
        Me.lblSoundSize.Size = New System.Drawing.Size(72, 16)
        Me.lblSoundSize.TabIndex = 7
        Me.lblSoundSize.Text = "Chunk Size"
        Me.lblSoundSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblSoundSize.Visible = False
        '
        'txtSoundOffset
        '
        Me.txtSoundOffset.BackColor = System.Drawing.SystemColors.Control
        Me.txtSoundOffset.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSoundOffset.Location = New System.Drawing.Point(88, 144)
        Me.txtSoundOffset.Name = "txtSoundOffset"
        Me.txtSoundOffset.Size = New System.Drawing.Size(248, 21)
        Me.txtSoundOffset.TabIndex = 6
        Me.txtSoundOffset.Text = ""
        Me.txtSoundOffset.Visible = False
        '
        'txtSoundSize
        '
        Me.txtSoundSize.BackColor = System.Drawing.SystemColors.Control
        Me.txtSoundSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSoundSize.Location = New System.Drawing.Point(88, 112)
        Me.txtSoundSize.Name = "txtSoundSize"
        Me.txtSoundSize.Size = New System.Drawing.Size(248, 21)
        Me.txtSoundSize.TabIndex = 5
        Me.txtSoundSize.Text = ""
        Me.txtSoundSize.Visible = False
        '
        'lblSoundFormat
        '
        Me.lblSoundFormat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSoundFormat.Location = New System.Drawing.Point(8, 48)
        Me.lblSoundFormat.Name = "lblSoundFormat"
        Me.lblSoundFormat.Size = New System.Drawing.Size(328, 24)
        Me.lblSoundFormat.TabIndex = 4
        Me.lblSoundFormat.Text = "Format: "
        Me.lblSoundFormat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSoundFormat.Visible = False
        '
        'lblSoundChannels
        '
        Me.lblSoundChannels.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSoundChannels.Location = New System.Drawing.Point(8, 16)
        Me.lblSoundChannels.Name = "lblSoundChannels"
        Me.lblSoundChannels.Size = New System.Drawing.Size(160, 24)
        Me.lblSoundChannels.TabIndex = 3
        Me.lblSoundChannels.Text = "Channels: "
        Me.lblSoundChannels.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSoundChannels.Visible = False
        '
        'grpBspEditor
        '
        Me.grpBspEditor.BackColor = System.Drawing.Color.Transparent
        Me.grpBspEditor.Controls.Add(Me.txtBspOffset)
        Me.grpBspEditor.Controls.Add(Me.lblBspOffset)
        Me.grpBspEditor.Controls.Add(Me.txtBspSize)
        Me.grpBspEditor.Controls.Add(Me.lblBspSize)
        Me.grpBspEditor.Controls.Add(Me.btnInjectBsp)
        Me.grpBspEditor.Controls.Add(Me.txtBspMagic)
        Me.grpBspEditor.Controls.Add(Me.lblBspMagic)
        Me.grpBspEditor.Location = New System.Drawing.Point(8, 32)
        Me.grpBspEditor.Name = "grpBspEditor"
        Me.grpBspEditor.Size = New System.Drawing.Size(360, 424)
        Me.grpBspEditor.TabIndex = 12
        Me.grpBspEditor.TabStop = False
        Me.grpBspEditor.Text = "BSP Editor"
        Me.grpBspEditor.Visible = False
        '
        'txtBspOffset
        '
        Me.txtBspOffset.BackColor = System.Drawing.SystemColors.Control
        Me.txtBspOffset.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBspOffset.Location = New System.Drawing.Point(56, 72)
        Me.txtBspOffset.Name = "txtBspOffset"
        Me.txtBspOffset.Size = New System.Drawing.Size(280, 21)
        Me.txtBspOffset.TabIndex = 6
        Me.txtBspOffset.Text = ""
        Me.txtBspOffset.Visible = False
        '
        'lblBspOffset
        '
        Me.lblBspOffset.Location = New System.Drawing.Point(8, 72)
        Me.lblBspOffset.Name = "lblBspOffset"
        Me.lblBspOffset.Size = New System.Drawing.Size(48, 24)
        Me.lblBspOffset.TabIndex = 5
        Me.lblBspOffset.Text = "Offset:"
        Me.lblBspOffset.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblBspOffset.Visible = False
        '
        'txtBspSize
        '
        Me.txtBspSize.BackColor = System.Drawing.SystemColors.Control
        Me.txtBspSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBspSize.Location = New System.Drawing.Point(56, 48)
        Me.txtBspSize.Name = "txtBspSize"
        Me.txtBspSize.Size = New System.Drawing.Size(280, 21)
        Me.txtBspSize.TabIndex = 4
        Me.txtBspSize.Text = ""
        Me.txtBspSize.Visible = False
        '
        'lblBspSize
        '
        Me.lblBspSize.Location = New System.Drawing.Point(8, 48)
        Me.lblBspSize.Name = "lblBspSize"
        Me.lblBspSize.Size = New System.Drawing.Size(48, 24)
        Me.lblBspSize.TabIndex = 3
        Me.lblBspSize.Text = "Size:"
        Me.lblBspSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblBspSize.Visible = False
        '
        'btnInjectBsp
        '
        Me.btnInjectBsp.BackColor = System.Drawing.Color.Transparent
        Me.btnInjectBsp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInjectBsp.Font = New System.Drawing.Font("Microsoft Sans Serif", 25.0!)
        Me.btnInjectBsp.ForeColor = System.Drawing.Color.Black
        Me.btnInjectBsp.Location = New System.Drawing.Point(8, 96)
        Me.btnInjectBsp.Name = "btnInjectBsp"
        Me.btnInjectBsp.Size = New System.Drawing.Size(344, 320)
        Me.btnInjectBsp.TabIndex = 2
        Me.btnInjectBsp.Text = "Inject BSP"
        Me.btnInjectBsp.Visible = False
        '
        'txtBspMagic
        '
        Me.txtBspMagic.BackColor = System.Drawing.SystemColors.Control
        Me.txtBspMagic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBspMagic.Location = New System.Drawing.Point(56, 24)
        Me.txtBspMagic.Name = "txtBspMagic"
        Me.txtBspMagic.Size = New System.Drawing.Size(280, 21)
        Me.txtBspMagic.TabIndex = 1
        Me.txtBspMagic.Text = ""
        Me.txtBspMagic.Visible = False
        '
        'lblBspMagic
        '
        Me.lblBspMagic.Location = New System.Drawing.Point(8, 24)
        Me.lblBspMagic.Name = "lblBspMagic"
        Me.lblBspMagic.Size = New System.Drawing.Size(48, 24)
        Me.lblBspMagic.TabIndex = 0
        Me.lblBspMagic.Text = "Magic:"
        Me.lblBspMagic.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblBspMagic.Visible = False
        '
        'grpModelEditor
        '
        Me.grpModelEditor.BackColor = System.Drawing.Color.Transparent
        Me.grpModelEditor.Controls.Add(Me.btnInjectRawModel)
        Me.grpModelEditor.Controls.Add(Me.btnSaveModel)
        Me.grpModelEditor.ForeColor = System.Drawing.Color.Black
        Me.grpModelEditor.Location = New System.Drawing.Point(8, 32)
        Me.grpModelEditor.Name = "grpModelEditor"
        Me.grpModelEditor.Size = New System.Drawing.Size(360, 424)
        Me.grpModelEditor.TabIndex = 13
        Me.grpModelEditor.TabStop = False
        Me.grpModelEditor.Text = "Model Editor"
        Me.grpModelEditor.Visible = False
        '
        'btnInjectRawModel
        '
        Me.btnInjectRawModel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInjectRawModel.ForeColor = System.Drawing.Color.Black
        Me.btnInjectRawModel.Location = New System.Drawing.Point(8, 56)
        Me.btnInjectRawModel.Name = "btnInjectRawModel"
        Me.btnInjectRawModel.Size = New System.Drawing.Size(344, 24)
        Me.btnInjectRawModel.TabIndex = 1
        Me.btnInjectRawModel.Text = "Raw Model Inject"
        Me.btnInjectRawModel.Visible = False
        '
        'btnSaveModel
        '
        Me.btnSaveModel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveModel.ForeColor = System.Drawing.Color.Black
        Me.btnSaveModel.Location = New System.Drawing.Point(8, 24)
        Me.btnSaveModel.Name = "btnSaveModel"
        Me.btnSaveModel.Size = New System.Drawing.Size(344, 24)
        Me.btnSaveModel.TabIndex = 0
        Me.btnSaveModel.Text = "Save Model"
        Me.btnSaveModel.Visible = False
        '
        'grpBitmapEditor
        '
        Me.grpBitmapEditor.BackColor = System.Drawing.Color.Transparent
        Me.grpBitmapEditor.Controls.Add(Me.chkBitmapEoF)
        Me.grpBitmapEditor.Controls.Add(Me.grpBitmapLod)
        Me.grpBitmapEditor.Controls.Add(Me.btnEditBitmap)
        Me.grpBitmapEditor.Controls.Add(Me.lblBitmapProperties)
        Me.grpBitmapEditor.Controls.Add(Me.btnInjectTexture)
        Me.grpBitmapEditor.Controls.Add(Me.btnSaveTexture)
        Me.grpBitmapEditor.Controls.Add(Me.btnInjectBitmap)
        Me.grpBitmapEditor.Controls.Add(Me.btnSaveBitmap)
        Me.grpBitmapEditor.Controls.Add(Me.trwBitmaps)
        Me.grpBitmapEditor.Controls.Add(Me.picBitmap)
        Me.grpBitmapEditor.Controls.Add(Me.grpBitmapProperties)
        Me.grpBitmapEditor.Controls.Add(Me.lblBitmapName)
        Me.grpBitmapEditor.Controls.Add(Me.btnInjectSubmap)
        Me.grpBitmapEditor.Controls.Add(Me.btnSaveSubmap)
        Me.grpBitmapEditor.Location = New System.Drawing.Point(8, 32)
        Me.grpBitmapEditor.Name = "grpBitmapEditor"
        Me.grpBitmapEditor.Size = New System.Drawing.Size(360, 512)
        Me.grpBitmapEditor.TabIndex = 14
        Me.grpBitmapEditor.TabStop = False
        Me.grpBitmapEditor.Text = "Bitmap Editor"
        Me.grpBitmapEditor.Visible = False
        '
        'chkBitmapEoF
        '
        Me.chkBitmapEoF.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkBitmapEoF.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkBitmapEoF.Location = New System.Drawing.Point(334, 176)
        Me.chkBitmapEoF.Name = "chkBitmapEoF"
        Me.chkBitmapEoF.Size = New System.Drawing.Size(18, 56)
        Me.chkBitmapEoF.TabIndex = 14
        Me.chkBitmapEoF.Text = "EoF"
        Me.chkBitmapEoF.Visible = False
        '
        'grpBitmapLod
        '
        Me.grpBitmapLod.Controls.Add(Me.btnSaveBitmapLod)
        Me.grpBitmapLod.Controls.Add(Me.lblBitmapLod)
        Me.grpBitmapLod.Controls.Add(Me.sldBitmapLod)
        Me.grpBitmapLod.Location = New System.Drawing.Point(8, 424)
        Me.grpBitmapLod.Name = "grpBitmapLod"
        Me.grpBitmapLod.Size = New System.Drawing.Size(344, 80)
        Me.grpBitmapLod.TabIndex = 13
        Me.grpBitmapLod.TabStop = False
        Me.grpBitmapLod.Text = "Level of Detail"
        Me.grpBitmapLod.Visible = False
        '
        'btnSaveBitmapLod
        '
        Me.btnSaveBitmapLod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveBitmapLod.Location = New System.Drawing.Point(224, 48)
        Me.btnSaveBitmapLod.Name = "btnSaveBitmapLod"
        Me.btnSaveBitmapLod.Size = New System.Drawing.Size(112, 24)
        Me.btnSaveBitmapLod.TabIndex = 12
        Me.btnSaveBitmapLod.Text = "Save"
        '
        'lblBitmapLod
        '
        Me.lblBitmapLod.Location = New System.Drawing.Point(224, 16)
        Me.lblBitmapLod.Name = "lblBitmapLod"
        Me.lblBitmapLod.Size = New System.Drawing.Size(112, 32)
        Me.lblBitmapLod.TabIndex = 11
        Me.lblBitmapLod.Text = "Left - Save Ram Right - High Detail"
        Me.lblBitmapLod.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'sldBitmapLod
        '
        Me.sldBitmapLod.BackColor = System.Drawing.Color.Lavender
        Me.sldBitmapLod.Location = New System.Drawing.Point(8, 24)
        Me.sldBitmapLod.Maximum = 6
        Me.sldBitmapLod.Minimum = 1
        Me.sldBitmapLod.Name = "sldBitmapLod"
        Me.sldBitmapLod.Size = New System.Drawing.Size(216, 45)
        Me.sldBitmapLod.TabIndex = 10
        Me.sldBitmapLod.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.sldBitmapLod.Value = 3
        '
        'btnEditBitmap
        '
        Me.btnEditBitmap.BackColor = System.Drawing.Color.Transparent
        Me.btnEditBitmap.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditBitmap.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.btnEditBitmap.ForeColor = System.Drawing.Color.Black
        Me.btnEditBitmap.Location = New System.Drawing.Point(256, 368)
        Me.btnEditBitmap.Name = "btnEditBitmap"
        Me.btnEditBitmap.Size = New System.Drawing.Size(96, 24)
        Me.btnEditBitmap.TabIndex = 12
        Me.btnEditBitmap.Text = "Edit Bitmap"
        Me.btnEditBitmap.Visible = False
        '
        'lblBitmapProperties
        '
        Me.lblBitmapProperties.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBitmapProperties.Location = New System.Drawing.Point(256, 400)
        Me.lblBitmapProperties.Name = "lblBitmapProperties"
        Me.lblBitmapProperties.Size = New System.Drawing.Size(96, 16)
        Me.lblBitmapProperties.TabIndex = 11
        Me.lblBitmapProperties.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBitmapProperties.Visible = False
        '
        'btnInjectTexture
        '
        Me.btnInjectTexture.BackColor = System.Drawing.Color.Transparent
        Me.btnInjectTexture.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInjectTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.btnInjectTexture.ForeColor = System.Drawing.Color.Black
        Me.btnInjectTexture.Location = New System.Drawing.Point(256, 336)
        Me.btnInjectTexture.Name = "btnInjectTexture"
        Me.btnInjectTexture.Size = New System.Drawing.Size(96, 24)
        Me.btnInjectTexture.TabIndex = 10
        Me.btnInjectTexture.Text = "Inject Texture"
        Me.btnInjectTexture.Visible = False
        '
        'btnSaveTexture
        '
        Me.btnSaveTexture.BackColor = System.Drawing.Color.Transparent
        Me.btnSaveTexture.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.btnSaveTexture.ForeColor = System.Drawing.Color.Black
        Me.btnSaveTexture.Location = New System.Drawing.Point(256, 304)
        Me.btnSaveTexture.Name = "btnSaveTexture"
        Me.btnSaveTexture.Size = New System.Drawing.Size(96, 24)
        Me.btnSaveTexture.TabIndex = 9
        Me.btnSaveTexture.Text = "Save Texture"
        Me.btnSaveTexture.Visible = False
        '
        'btnInjectBitmap
        '
        Me.btnInjectBitmap.BackColor = System.Drawing.Color.Transparent
        Me.btnInjectBitmap.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInjectBitmap.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.btnInjectBitmap.ForeColor = System.Drawing.Color.Black
        Me.btnInjectBitmap.Location = New System.Drawing.Point(256, 208)
        Me.btnInjectBitmap.Name = "btnInjectBitmap"
        Me.btnInjectBitmap.Size = New System.Drawing.Size(72, 24)
        Me.btnInjectBitmap.TabIndex = 8
        Me.btnInjectBitmap.Text = "Inject Bitmap"
        Me.btnInjectBitmap.Visible = False
        '
        'btnSaveBitmap
        '
        Me.btnSaveBitmap.BackColor = System.Drawing.Color.Transparent
        Me.btnSaveBitmap.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveBitmap.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.btnSaveBitmap.ForeColor = System.Drawing.Color.Black
        Me.btnSaveBitmap.Location = New System.Drawing.Point(256, 176)
        Me.btnSaveBitmap.Name = "btnSaveBitmap"
        Me.btnSaveBitmap.Size = New System.Drawing.Size(72, 24)
        Me.btnSaveBitmap.TabIndex = 7
        Me.btnSaveBitmap.Text = "Save Bitmap"
        Me.btnSaveBitmap.Visible = False
        '
        'trwBitmaps
        '
        Me.trwBitmaps.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.trwBitmaps.ImageIndex = -1
        Me.trwBitmaps.Location = New System.Drawing.Point(184, 56)
        Me.trwBitmaps.Name = "trwBitmaps"
        Me.trwBitmaps.SelectedImageIndex = -1
        Me.trwBitmaps.Size = New System.Drawing.Size(160, 104)
        Me.trwBitmaps.TabIndex = 2
        Me.trwBitmaps.Visible = False
        '
        'picBitmap
        '
        Me.picBitmap.BackColor = System.Drawing.Color.Transparent
        Me.picBitmap.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picBitmap.Location = New System.Drawing.Point(8, 176)
        Me.picBitmap.Name = "picBitmap"
        Me.picBitmap.Size = New System.Drawing.Size(240, 240)
        Me.picBitmap.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picBitmap.TabIndex = 3
        Me.picBitmap.TabStop = False
        Me.picBitmap.Visible = False
        '
        'grpBitmapProperties
        '
        Me.grpBitmapProperties.Controls.Add(Me.btnSaveBitmapInfo)
        Me.grpBitmapProperties.Controls.Add(Me.lblBitmapMap)
        Me.grpBitmapProperties.Controls.Add(Me.lblBitmapSize)
        Me.grpBitmapProperties.Controls.Add(Me.lblBitmapOffset)
        Me.grpBitmapProperties.Controls.Add(Me.txtBitmapSize)
        Me.grpBitmapProperties.Controls.Add(Me.txtBitmapOffset)
        Me.grpBitmapProperties.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpBitmapProperties.Location = New System.Drawing.Point(8, 40)
        Me.grpBitmapProperties.Name = "grpBitmapProperties"
        Me.grpBitmapProperties.Size = New System.Drawing.Size(344, 128)
        Me.grpBitmapProperties.TabIndex = 1
        Me.grpBitmapProperties.TabStop = False
        Me.grpBitmapProperties.Text = "Properties"
        Me.grpBitmapProperties.Visible = False
        '
        'btnSaveBitmapInfo
        '
        Me.btnSaveBitmapInfo.BackColor = System.Drawing.Color.Transparent
        Me.btnSaveBitmapInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveBitmapInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.btnSaveBitmapInfo.ForeColor = System.Drawing.Color.Black
        Me.btnSaveBitmapInfo.Location = New System.Drawing.Point(8, 96)
        Me.btnSaveBitmapInfo.Name = "btnSaveBitmapInfo"
        Me.btnSaveBitmapInfo.Size = New System.Drawing.Size(160, 24)
        Me.btnSaveBitmapInfo.TabIndex = 8
        Me.btnSaveBitmapInfo.Text = "Save Changes"
        Me.btnSaveBitmapInfo.Visible = False
        '
        'lblBitmapMap
        '
        Me.lblBitmapMap.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBitmapMap.Location = New System.Drawing.Point(8, 64)
        Me.lblBitmapMap.Name = "lblBitmapMap"
        Me.lblBitmapMap.Size = New System.Drawing.Size(160, 24)
        Me.lblBitmapMap.TabIndex = 4
        Me.lblBitmapMap.Text = "Map: "
        Me.lblBitmapMap.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBitmapSize
        '
        Me.lblBitmapSize.Location = New System.Drawing.Point(8, 40)
        Me.lblBitmapSize.Name = "lblBitmapSize"
        Me.lblBitmapSize.Size = New System.Drawing.Size(40, 16)
        Me.lblBitmapSize.TabIndex = 3
        Me.lblBitmapSize.Text = "Size"
        Me.lblBitmapSize.Visible = False
        '
        'lblBitmapOffset
        '
        Me.lblBitmapOffset.Location = New System.Drawing.Point(8, 16)
        Me.lblBitmapOffset.Name = "lblBitmapOffset"
        Me.lblBitmapOffset.Size = New System.Drawing.Size(40, 16)
        Me.lblBitmapOffset.TabIndex = 2
        Me.lblBitmapOffset.Text = "Offset"
        Me.lblBitmapOffset.Visible = False
        '
        'txtBitmapSize
        '
        Me.txtBitmapSize.BackColor = System.Drawing.SystemColors.Control
        Me.txtBitmapSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBitmapSize.Location = New System.Drawing.Point(48, 40)
        Me.txtBitmapSize.Name = "txtBitmapSize"
        Me.txtBitmapSize.Size = New System.Drawing.Size(120, 21)
        Me.txtBitmapSize.TabIndex = 1
        Me.txtBitmapSize.Text = ""
        Me.txtBitmapSize.Visible = False
        '
        'txtBitmapOffset
        '
        Me.txtBitmapOffset.BackColor = System.Drawing.SystemColors.Control
        Me.txtBitmapOffset.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBitmapOffset.Location = New System.Drawing.Point(48, 16)
        Me.txtBitmapOffset.Name = "txtBitmapOffset"
        Me.txtBitmapOffset.Size = New System.Drawing.Size(120, 21)
        Me.txtBitmapOffset.TabIndex = 0
        Me.txtBitmapOffset.Text = ""
        Me.txtBitmapOffset.Visible = False
        '
        'lblBitmapName
        '
        Me.lblBitmapName.Location = New System.Drawing.Point(8, 16)
        Me.lblBitmapName.Name = "lblBitmapName"
        Me.lblBitmapName.Size = New System.Drawing.Size(336, 24)
        Me.lblBitmapName.TabIndex = 0
        Me.lblBitmapName.Text = "No Bitmap Selected"
        Me.lblBitmapName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBitmapName.Visible = False
        '
        'btnInjectSubmap
        '
        Me.btnInjectSubmap.BackColor = System.Drawing.Color.Transparent
        Me.btnInjectSubmap.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInjectSubmap.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.btnInjectSubmap.ForeColor = System.Drawing.Color.Black
        Me.btnInjectSubmap.Location = New System.Drawing.Point(256, 272)
        Me.btnInjectSubmap.Name = "btnInjectSubmap"
        Me.btnInjectSubmap.Size = New System.Drawing.Size(96, 24)
        Me.btnInjectSubmap.TabIndex = 6
        Me.btnInjectSubmap.Text = "Inject Submap"
        Me.btnInjectSubmap.Visible = False
        '
        'btnSaveSubmap
        '
        Me.btnSaveSubmap.BackColor = System.Drawing.Color.Transparent
        Me.btnSaveSubmap.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveSubmap.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.btnSaveSubmap.ForeColor = System.Drawing.Color.Black
        Me.btnSaveSubmap.Location = New System.Drawing.Point(256, 240)
        Me.btnSaveSubmap.Name = "btnSaveSubmap"
        Me.btnSaveSubmap.Size = New System.Drawing.Size(96, 24)
        Me.btnSaveSubmap.TabIndex = 5
        Me.btnSaveSubmap.Text = "Save Submap"
        Me.btnSaveSubmap.Visible = False
        '
        'panTagEditor
        '
        Me.panTagEditor.BackColor = System.Drawing.Color.Transparent
        Me.panTagEditor.Controls.Add(Me.xpcUseless)
        Me.panTagEditor.LargeImage = CType(resources.GetObject("panTagEditor.LargeImage"), System.Drawing.Image)
        Me.panTagEditor.Location = New System.Drawing.Point(1, 26)
        Me.panTagEditor.Name = "panTagEditor"
        Me.panTagEditor.Size = New System.Drawing.Size(392, 496)
        Me.panTagEditor.TabIndex = 2
        Me.panTagEditor.Text = "Tag Editor"
        '
        'xpcUseless
        '
        Me.xpcUseless.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpcUseless.Anchored = False
        Me.xpcUseless.Animated = False
        Me.xpcUseless.AnimationTime = 100
        Me.xpcUseless.BackColor = System.Drawing.Color.Transparent
        Me.xpcUseless.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.xpcUseless.CanToggle = False
        Me.xpcUseless.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.xpcUseless.CaptionStyle = XPanderControl.XPander.CaptionStyleEnum.Normal
        Me.xpcUseless.CaptionText = "Meta Editor"
        Me.xpcUseless.ChevronStyle = XPanderControl.XPander.ChevronStyleEnum.Normal
        Me.xpcUseless.CollapsedHighlightImage = CType(resources.GetObject("xpcUseless.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcUseless.CollapsedImage = CType(resources.GetObject("xpcUseless.CollapsedImage"), System.Drawing.Bitmap)
        Me.xpcUseless.Controls.Add(Me.grpPlugin)
        Me.xpcUseless.DockPadding.Top = 25
        Me.xpcUseless.ExpandedHighlightImage = CType(resources.GetObject("xpcUseless.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcUseless.ExpandedImage = CType(resources.GetObject("xpcUseless.ExpandedImage"), System.Drawing.Bitmap)
        Me.xpcUseless.Location = New System.Drawing.Point(8, 8)
        Me.xpcUseless.Name = "xpcUseless"
        Me.xpcUseless.ShowTooltips = True
        Me.xpcUseless.Size = New System.Drawing.Size(378, 480)
        Me.xpcUseless.TabIndex = 3
        Me.xpcUseless.Tag = 1
        Me.xpcUseless.TooltipText = Nothing
        '
        'grpPlugin
        '
        Me.grpPlugin.BackColor = System.Drawing.Color.Transparent
        Me.grpPlugin.Controls.Add(Me.btnPluginInfo)
        Me.grpPlugin.Controls.Add(Me.btnSavePlugin)
        Me.grpPlugin.Location = New System.Drawing.Point(8, 32)
        Me.grpPlugin.Name = "grpPlugin"
        Me.grpPlugin.Size = New System.Drawing.Size(360, 440)
        Me.grpPlugin.TabIndex = 9
        Me.grpPlugin.TabStop = False
        Me.grpPlugin.Text = "Plugin System"
        Me.grpPlugin.Visible = False
        '
        'btnPluginInfo
        '
        Me.btnPluginInfo.BackColor = System.Drawing.Color.Transparent
        Me.btnPluginInfo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnPluginInfo.Location = New System.Drawing.Point(224, 408)
        Me.btnPluginInfo.Name = "btnPluginInfo"
        Me.btnPluginInfo.Size = New System.Drawing.Size(128, 24)
        Me.btnPluginInfo.TabIndex = 1
        Me.btnPluginInfo.Text = "Get Item Info"
        Me.btnPluginInfo.Visible = False
        '
        'btnSavePlugin
        '
        Me.btnSavePlugin.BackColor = System.Drawing.Color.Transparent
        Me.btnSavePlugin.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnSavePlugin.Location = New System.Drawing.Point(8, 408)
        Me.btnSavePlugin.Name = "btnSavePlugin"
        Me.btnSavePlugin.Size = New System.Drawing.Size(128, 24)
        Me.btnSavePlugin.TabIndex = 0
        Me.btnSavePlugin.Text = "Save Changes"
        Me.btnSavePlugin.Visible = False
        '
        'panMetaFunctions
        '
        Me.panMetaFunctions.Controls.Add(Me.xpcMetaFunctions)
        Me.panMetaFunctions.LargeImage = CType(resources.GetObject("panMetaFunctions.LargeImage"), System.Drawing.Image)
        Me.panMetaFunctions.Location = New System.Drawing.Point(1, 26)
        Me.panMetaFunctions.Name = "panMetaFunctions"
        Me.panMetaFunctions.Size = New System.Drawing.Size(392, 496)
        Me.panMetaFunctions.TabIndex = 4
        Me.panMetaFunctions.Text = "Meta Functions"
        '
        'xpcMetaFunctions
        '
        Me.xpcMetaFunctions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpcMetaFunctions.Anchored = False
        Me.xpcMetaFunctions.Animated = True
        Me.xpcMetaFunctions.AnimationTime = 100
        Me.xpcMetaFunctions.BackColor = System.Drawing.Color.Transparent
        Me.xpcMetaFunctions.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.xpcMetaFunctions.CanToggle = False
        Me.xpcMetaFunctions.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.xpcMetaFunctions.CaptionStyle = XPanderControl.XPander.CaptionStyleEnum.Normal
        Me.xpcMetaFunctions.CaptionText = "Meta Functions"
        Me.xpcMetaFunctions.ChevronStyle = XPanderControl.XPander.ChevronStyleEnum.Normal
        Me.xpcMetaFunctions.CollapsedHighlightImage = CType(resources.GetObject("xpcMetaFunctions.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcMetaFunctions.CollapsedImage = CType(resources.GetObject("xpcMetaFunctions.CollapsedImage"), System.Drawing.Bitmap)
        Me.xpcMetaFunctions.Controls.Add(Me.chkRecursive)
        Me.xpcMetaFunctions.Controls.Add(Me.btnInjectMeta)
        Me.xpcMetaFunctions.Controls.Add(Me.btnSaveMeta)
        Me.xpcMetaFunctions.Controls.Add(Me.lblRandomBox)
        Me.xpcMetaFunctions.DockPadding.Top = 25
        Me.xpcMetaFunctions.ExpandedHighlightImage = CType(resources.GetObject("xpcMetaFunctions.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcMetaFunctions.ExpandedImage = CType(resources.GetObject("xpcMetaFunctions.ExpandedImage"), System.Drawing.Bitmap)
        Me.xpcMetaFunctions.Location = New System.Drawing.Point(8, 8)
        Me.xpcMetaFunctions.Name = "xpcMetaFunctions"
        Me.xpcMetaFunctions.ShowTooltips = True
        Me.xpcMetaFunctions.Size = New System.Drawing.Size(378, 480)
        Me.xpcMetaFunctions.TabIndex = 6
        Me.xpcMetaFunctions.Tag = 2
        Me.xpcMetaFunctions.TooltipText = Nothing
        '
        'chkRecursive
        '
        Me.chkRecursive.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkRecursive.BackColor = System.Drawing.Color.Transparent
        Me.chkRecursive.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkRecursive.Location = New System.Drawing.Point(8, 96)
        Me.chkRecursive.Name = "chkRecursive"
        Me.chkRecursive.Size = New System.Drawing.Size(360, 24)
        Me.chkRecursive.TabIndex = 13
        Me.chkRecursive.Text = "Recursive!"
        Me.chkRecursive.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnInjectMeta
        '
        Me.btnInjectMeta.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInjectMeta.Location = New System.Drawing.Point(8, 64)
        Me.btnInjectMeta.Name = "btnInjectMeta"
        Me.btnInjectMeta.Size = New System.Drawing.Size(360, 24)
        Me.btnInjectMeta.TabIndex = 12
        Me.btnInjectMeta.Text = "Inject Meta"
        '
        'btnSaveMeta
        '
        Me.btnSaveMeta.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveMeta.Location = New System.Drawing.Point(8, 32)
        Me.btnSaveMeta.Name = "btnSaveMeta"
        Me.btnSaveMeta.Size = New System.Drawing.Size(360, 24)
        Me.btnSaveMeta.TabIndex = 11
        Me.btnSaveMeta.Text = "Save Meta"
        '
        'lblRandomBox
        '
        Me.lblRandomBox.BackColor = System.Drawing.Color.Transparent
        Me.lblRandomBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblRandomBox.Location = New System.Drawing.Point(8, 448)
        Me.lblRandomBox.Name = "lblRandomBox"
        Me.lblRandomBox.Size = New System.Drawing.Size(360, 24)
        Me.lblRandomBox.TabIndex = 7
        Me.lblRandomBox.Text = "Click me to add a tag!"
        Me.lblRandomBox.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblRandomBox.Visible = True
        '
        'panInformation
        '
        Me.panInformation.Controls.Add(Me.xplLeft)
        Me.panInformation.LargeImage = CType(resources.GetObject("panInformation.LargeImage"), System.Drawing.Image)
        Me.panInformation.Location = New System.Drawing.Point(1, 26)
        Me.panInformation.Name = "panInformation"
        Me.panInformation.Size = New System.Drawing.Size(392, 496)
        Me.panInformation.TabIndex = 5
        Me.panInformation.Text = "Information"
        '
        'xplLeft
        '
        Me.xplLeft.AutoScroll = True
        Me.xplLeft.BackColor = System.Drawing.Color.LightBlue
        Me.xplLeft.BackColorDark = System.Drawing.Color.LightBlue
        Me.xplLeft.BackColorLight = System.Drawing.Color.LightBlue
        Me.xplLeft.Controls.Add(Me.xpcTagInfo)
        Me.xplLeft.Controls.Add(Me.xpcMapInfo)
        Me.xplLeft.Location = New System.Drawing.Point(0, 0)
        Me.xplLeft.Name = "xplLeft"
        Me.xplLeft.Size = New System.Drawing.Size(394, 500)
        Me.xplLeft.TabIndex = 0
        '
        'xpcTagInfo
        '
        Me.xpcTagInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpcTagInfo.Anchored = False
        Me.xpcTagInfo.Animated = False
        Me.xpcTagInfo.AnimationTime = 100
        Me.xpcTagInfo.BackColor = System.Drawing.Color.Transparent
        Me.xpcTagInfo.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.xpcTagInfo.CanToggle = True
        Me.xpcTagInfo.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.xpcTagInfo.CaptionStyle = XPanderControl.XPander.CaptionStyleEnum.Normal
        Me.xpcTagInfo.CaptionText = "Tag Information"
        Me.xpcTagInfo.ChevronStyle = XPanderControl.XPander.ChevronStyleEnum.Normal
        Me.xpcTagInfo.CollapsedHighlightImage = CType(resources.GetObject("xpcTagInfo.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcTagInfo.CollapsedImage = CType(resources.GetObject("xpcTagInfo.CollapsedImage"), System.Drawing.Bitmap)
        Me.xpcTagInfo.Controls.Add(Me.txtTI)
        Me.xpcTagInfo.Controls.Add(Me.txtMS)
        Me.xpcTagInfo.Controls.Add(Me.lblTI)
        Me.xpcTagInfo.Controls.Add(Me.lblMS)
        Me.xpcTagInfo.Controls.Add(Me.lblMO)
        Me.xpcTagInfo.Controls.Add(Me.txtMO)
        Me.xpcTagInfo.Controls.Add(Me.btnSaveTagInfo)
        Me.xpcTagInfo.Controls.Add(Me.cmbInfoTagType)
        Me.xpcTagInfo.Controls.Add(Me.Label5)
        Me.xpcTagInfo.Controls.Add(Me.txtFilename)
        Me.xpcTagInfo.Controls.Add(Me.lblFilename)
        Me.xpcTagInfo.DockPadding.Top = 25
        Me.xpcTagInfo.ExpandedHighlightImage = CType(resources.GetObject("xpcTagInfo.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcTagInfo.ExpandedImage = CType(resources.GetObject("xpcTagInfo.ExpandedImage"), System.Drawing.Bitmap)
        Me.xpcTagInfo.Location = New System.Drawing.Point(8, 8)
        Me.xpcTagInfo.Name = "xpcTagInfo"
        Me.xpcTagInfo.ShowTooltips = True
        Me.xpcTagInfo.Size = New System.Drawing.Size(378, 168)
        Me.xpcTagInfo.TabIndex = 2
        Me.xpcTagInfo.Tag = 0
        Me.xpcTagInfo.TooltipText = Nothing
        '
        'txtTI
        '
        Me.txtTI.BackColor = System.Drawing.SystemColors.Window
        Me.txtTI.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTI.Location = New System.Drawing.Point(256, 72)
        Me.txtTI.Name = "txtTI"
        Me.txtTI.ReadOnly = True
        Me.txtTI.Size = New System.Drawing.Size(112, 21)
        Me.txtTI.TabIndex = 16
        Me.txtTI.Text = ""
        '
        'txtMS
        '
        Me.txtMS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMS.Location = New System.Drawing.Point(256, 104)
        Me.txtMS.Name = "txtMS"
        Me.txtMS.Size = New System.Drawing.Size(112, 21)
        Me.txtMS.TabIndex = 15
        Me.txtMS.Text = ""
        '
        'lblTI
        '
        Me.lblTI.Location = New System.Drawing.Point(192, 72)
        Me.lblTI.Name = "lblTI"
        Me.lblTI.Size = New System.Drawing.Size(64, 16)
        Me.lblTI.TabIndex = 14
        Me.lblTI.Text = "Identifier:"
        Me.lblTI.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblMS
        '
        Me.lblMS.Location = New System.Drawing.Point(192, 104)
        Me.lblMS.Name = "lblMS"
        Me.lblMS.Size = New System.Drawing.Size(64, 16)
        Me.lblMS.TabIndex = 13
        Me.lblMS.Text = "Meta Size:"
        Me.lblMS.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblMO
        '
        Me.lblMO.Location = New System.Drawing.Point(8, 104)
        Me.lblMO.Name = "lblMO"
        Me.lblMO.Size = New System.Drawing.Size(72, 17)
        Me.lblMO.TabIndex = 12
        Me.lblMO.Text = "Meta Offset:"
        Me.lblMO.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'txtMO
        '
        Me.txtMO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMO.Location = New System.Drawing.Point(80, 104)
        Me.txtMO.Name = "txtMO"
        Me.txtMO.Size = New System.Drawing.Size(112, 21)
        Me.txtMO.TabIndex = 11
        Me.txtMO.Text = ""
        '
        'btnSaveTagInfo
        '
        Me.btnSaveTagInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveTagInfo.Location = New System.Drawing.Point(8, 136)
        Me.btnSaveTagInfo.Name = "btnSaveTagInfo"
        Me.btnSaveTagInfo.Size = New System.Drawing.Size(360, 24)
        Me.btnSaveTagInfo.TabIndex = 10
        Me.btnSaveTagInfo.Text = "Save Tag Information"
        '
        'cmbInfoTagType
        '
        Me.cmbInfoTagType.Location = New System.Drawing.Point(80, 72)
        Me.cmbInfoTagType.Name = "cmbInfoTagType"
        Me.cmbInfoTagType.Size = New System.Drawing.Size(112, 21)
        Me.cmbInfoTagType.Sorted = True
        Me.cmbInfoTagType.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Tag Type:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'txtFilename
        '
        Me.txtFilename.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFilename.Location = New System.Drawing.Point(8, 40)
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Size = New System.Drawing.Size(360, 21)
        Me.txtFilename.TabIndex = 4
        Me.txtFilename.Text = ""
        '
        'lblFilename
        '
        Me.lblFilename.Location = New System.Drawing.Point(8, 26)
        Me.lblFilename.Name = "lblFilename"
        Me.lblFilename.Size = New System.Drawing.Size(56, 14)
        Me.lblFilename.TabIndex = 3
        Me.lblFilename.Text = "Filename:"
        '
        'xpcMapInfo
        '
        Me.xpcMapInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpcMapInfo.Anchored = False
        Me.xpcMapInfo.Animated = True
        Me.xpcMapInfo.AnimationTime = 100
        Me.xpcMapInfo.BackColor = System.Drawing.Color.Transparent
        Me.xpcMapInfo.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.xpcMapInfo.CanToggle = True
        Me.xpcMapInfo.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.xpcMapInfo.CaptionStyle = XPanderControl.XPander.CaptionStyleEnum.Normal
        Me.xpcMapInfo.CaptionText = "Map Information"
        Me.xpcMapInfo.ChevronStyle = XPanderControl.XPander.ChevronStyleEnum.Normal
        Me.xpcMapInfo.CollapsedHighlightImage = CType(resources.GetObject("xpcMapInfo.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcMapInfo.CollapsedImage = CType(resources.GetObject("xpcMapInfo.CollapsedImage"), System.Drawing.Bitmap)
        Me.xpcMapInfo.Controls.Add(Me.lblMDO)
        Me.xpcMapInfo.Controls.Add(Me.lblSIO)
        Me.xpcMapInfo.Controls.Add(Me.lblIO)
        Me.xpcMapInfo.Controls.Add(Me.lblTTC)
        Me.xpcMapInfo.Controls.Add(Me.lblTC)
        Me.xpcMapInfo.Controls.Add(Me.lblMM)
        Me.xpcMapInfo.Controls.Add(Me.lblCRC)
        Me.xpcMapInfo.Controls.Add(Me.lblMN)
        Me.xpcMapInfo.DockPadding.Top = 25
        Me.xpcMapInfo.ExpandedHighlightImage = CType(resources.GetObject("xpcMapInfo.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.xpcMapInfo.ExpandedImage = CType(resources.GetObject("xpcMapInfo.ExpandedImage"), System.Drawing.Bitmap)
        Me.xpcMapInfo.Location = New System.Drawing.Point(8, 184)
        Me.xpcMapInfo.Name = "xpcMapInfo"
        Me.xpcMapInfo.ShowTooltips = True
        Me.xpcMapInfo.Size = New System.Drawing.Size(378, 160)
        Me.xpcMapInfo.TabIndex = 1
        Me.xpcMapInfo.Tag = 1
        Me.xpcMapInfo.TooltipText = Nothing
        '
        'lblMDO
        '
        Me.lblMDO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMDO.Location = New System.Drawing.Point(8, 136)
        Me.lblMDO.Name = "lblMDO"
        Me.lblMDO.Size = New System.Drawing.Size(360, 16)
        Me.lblMDO.TabIndex = 10
        Me.lblMDO.Text = "Metadata Offset - "
        Me.lblMDO.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSIO
        '
        Me.lblSIO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSIO.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.lblSIO.Location = New System.Drawing.Point(8, 122)
        Me.lblSIO.Name = "lblSIO"
        Me.lblSIO.Size = New System.Drawing.Size(360, 16)
        Me.lblSIO.TabIndex = 9
        Me.lblSIO.Text = "String Index Offset - "
        Me.lblSIO.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblIO
        '
        Me.lblIO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblIO.Location = New System.Drawing.Point(8, 107)
        Me.lblIO.Name = "lblIO"
        Me.lblIO.Size = New System.Drawing.Size(360, 16)
        Me.lblIO.TabIndex = 8
        Me.lblIO.Text = "Tag Index Offset - "
        Me.lblIO.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTTC
        '
        Me.lblTTC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTTC.Location = New System.Drawing.Point(8, 62)
        Me.lblTTC.Name = "lblTTC"
        Me.lblTTC.Size = New System.Drawing.Size(360, 16)
        Me.lblTTC.TabIndex = 7
        Me.lblTTC.Text = "Checksum - "
        Me.lblTTC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTC
        '
        Me.lblTC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTC.Location = New System.Drawing.Point(8, 92)
        Me.lblTC.Name = "lblTC"
        Me.lblTC.Size = New System.Drawing.Size(360, 16)
        Me.lblTC.TabIndex = 6
        Me.lblTC.Text = "Tag Count - "
        Me.lblTC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMM
        '
        Me.lblMM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMM.Location = New System.Drawing.Point(8, 77)
        Me.lblMM.Name = "lblMM"
        Me.lblMM.Size = New System.Drawing.Size(360, 16)
        Me.lblMM.TabIndex = 5
        Me.lblMM.Text = "Map Magic - "
        Me.lblMM.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCRC
        '
        Me.lblCRC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCRC.Location = New System.Drawing.Point(8, 47)
        Me.lblCRC.Name = "lblCRC"
        Me.lblCRC.Size = New System.Drawing.Size(360, 16)
        Me.lblCRC.TabIndex = 4
        Me.lblCRC.Text = "Hash - "
        Me.lblCRC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMN
        '
        Me.lblMN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMN.Location = New System.Drawing.Point(8, 32)
        Me.lblMN.Name = "lblMN"
        Me.lblMN.Size = New System.Drawing.Size(360, 16)
        Me.lblMN.TabIndex = 3
        Me.lblMN.Text = "Map Name - "
        Me.lblMN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'trwTagViewer
        '
        Me.trwTagViewer.BackColor = System.Drawing.Color.LightBlue
        Me.trwTagViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.trwTagViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trwTagViewer.HideSelection = False
        Me.trwTagViewer.HotTracking = True
        Me.trwTagViewer.ImageIndex = -1
        Me.trwTagViewer.LabelEdit = True
        Me.trwTagViewer.Location = New System.Drawing.Point(0, 0)
        Me.trwTagViewer.Name = "trwTagViewer"
        Me.trwTagViewer.SelectedImageIndex = -1
        Me.trwTagViewer.Size = New System.Drawing.Size(397, 569)
        Me.trwTagViewer.Sorted = True
        Me.trwTagViewer.TabIndex = 0
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuTools, Me.mnuView, Me.mnuResources, Me.mnuAbout})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileOpen, Me.mnuFileClose, Me.mnuFileSep1, Me.mnuFileSep2, Me.mnuFileExit})
        Me.mnuFile.Text = "File"
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Index = 0
        Me.mnuFileOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuFileOpen.Text = "Open"
        '
        'mnuFileClose
        '
        Me.mnuFileClose.Index = 1
        Me.mnuFileClose.Shortcut = System.Windows.Forms.Shortcut.CtrlW
        Me.mnuFileClose.Text = "Close"
        '
        'mnuFileSep1
        '
        Me.mnuFileSep1.Index = 2
        Me.mnuFileSep1.Text = "-"
        '
        'mnuFileSep2
        '
        Me.mnuFileSep2.Index = 3
        Me.mnuFileSep2.Text = "-"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Index = 4
        Me.mnuFileExit.Shortcut = System.Windows.Forms.Shortcut.CtrlQ
        Me.mnuFileExit.Text = "Exit"
        '
        'mnuTools
        '
        Me.mnuTools.Index = 1
        Me.mnuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuChecksums, Me.mnuShiftStrings, Me.mnuToolsSep1, Me.mnuCompiler, Me.mnuBlueGuerilla, Me.mnuBetaStuff, Me.mnuMicrosoft, Me.mnuDebug})
        Me.mnuTools.Text = "Tools"
        Me.mnuTools.Visible = False
        '
        'mnuChecksums
        '
        Me.mnuChecksums.Index = 0
        Me.mnuChecksums.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnuChecksums.Text = "Checksum Recalculator"
        '
        'mnuShiftStrings
        '
        Me.mnuShiftStrings.Index = 1
        Me.mnuShiftStrings.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftS
        Me.mnuShiftStrings.Text = "Shift String Table"
        Me.mnuShiftStrings.Visible = False
        '
        'mnuToolsSep1
        '
        Me.mnuToolsSep1.Index = 2
        Me.mnuToolsSep1.Text = "-"
        '
        'mnuCompiler
        '
        Me.mnuCompiler.Index = 3
        Me.mnuCompiler.Shortcut = System.Windows.Forms.Shortcut.CtrlB
        Me.mnuCompiler.Text = "Map Compiler"
        '
        'mnuBlueGuerilla
        '
        Me.mnuBlueGuerilla.Index = 4
        Me.mnuBlueGuerilla.Shortcut = System.Windows.Forms.Shortcut.CtrlG
        Me.mnuBlueGuerilla.Text = "blueGuerilla"
        '
        'mnuBetaStuff
        '
        Me.mnuBetaStuff.Index = 5
        Me.mnuBetaStuff.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuVE, Me.mnuXapien, Me.mnuBetaSep1, Me.mnuRebuildMap})
        Me.mnuBetaStuff.Text = "Beta Stuff"
        Me.mnuBetaStuff.Visible = False
        '
        'mnuVE
        '
        Me.mnuVE.Index = 0
        Me.mnuVE.Text = "Visual Editor"
        '
        'mnuXapien
        '
        Me.mnuXapien.Index = 1
        Me.mnuXapien.Text = "Xapien"
        '
        'mnuBetaSep1
        '
        Me.mnuBetaSep1.Index = 2
        Me.mnuBetaSep1.Text = "-"
        '
        'mnuRebuildMap
        '
        Me.mnuRebuildMap.Index = 3
        Me.mnuRebuildMap.Text = "Rebuild a Halo Map"
        '
        'mnuMicrosoft
        '
        Me.mnuMicrosoft.Index = 6
        Me.mnuMicrosoft.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSSE, Me.mnuZeroPad, Me.mnuFindLocation, Me.mnuMsSep1, Me.mnuExportStructureXml, Me.mnuReReference, Me.mnuAddRawToEnd})
        Me.mnuMicrosoft.Text = "Technical Stuff"
        '
        'mnuSSE
        '
        Me.mnuSSE.Index = 0
        Me.mnuSSE.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftE
        Me.mnuSSE.Text = "Script String Editor"
        '
        'mnuZeroPad
        '
        Me.mnuZeroPad.Index = 1
        Me.mnuZeroPad.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
        Me.mnuZeroPad.Text = "Zero Out Padding"
        '
        'mnuFindLocation
        '
        Me.mnuFindLocation.Index = 2
        Me.mnuFindLocation.Shortcut = System.Windows.Forms.Shortcut.CtrlL
        Me.mnuFindLocation.Text = "Location Information"
        '
        'mnuMsSep1
        '
        Me.mnuMsSep1.Index = 3
        Me.mnuMsSep1.Text = "-"
        '
        'mnuExportStructureXml
        '
        Me.mnuExportStructureXml.Index = 4
        Me.mnuExportStructureXml.Shortcut = System.Windows.Forms.Shortcut.CtrlE
        Me.mnuExportStructureXml.Text = "Export Structure Xml"
        '
        'mnuReReference
        '
        Me.mnuReReference.Index = 5
        Me.mnuReReference.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        Me.mnuReReference.Text = "ReReference Map"
        '
        'mnuAddRawToEnd
        '
        Me.mnuAddRawToEnd.Index = 6
        Me.mnuAddRawToEnd.Text = "Add Raw Data to End of Map"
        '
        'mnuDebug
        '
        Me.mnuDebug.Index = 7
        Me.mnuDebug.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuDumpMemory})
        Me.mnuDebug.Text = "Debug Stuff"
        Me.mnuDebug.Visible = False
        '
        'mnuDumpMemory
        '
        Me.mnuDumpMemory.Index = 0
        Me.mnuDumpMemory.Text = "Dump Memory"
        '
        'mnuView
        '
        Me.mnuView.Index = 2
        Me.mnuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAlphabetize, Me.mnuSortBy})
        Me.mnuView.Text = "View"
        '
        'mnuAlphabetize
        '
        Me.mnuAlphabetize.Checked = True
        Me.mnuAlphabetize.Index = 0
        Me.mnuAlphabetize.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.mnuAlphabetize.Text = "Alphabetize"
        '
        'mnuSortBy
        '
        Me.mnuSortBy.Index = 1
        Me.mnuSortBy.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSbTagType, Me.mnuSbFolders})
        Me.mnuSortBy.Text = "Sort By"
        '
        'mnuSbTagType
        '
        Me.mnuSbTagType.Checked = True
        Me.mnuSbTagType.Index = 0
        Me.mnuSbTagType.RadioCheck = True
        Me.mnuSbTagType.Shortcut = System.Windows.Forms.Shortcut.CtrlT
        Me.mnuSbTagType.Text = "Tag Type"
        '
        'mnuSbFolders
        '
        Me.mnuSbFolders.Index = 1
        Me.mnuSbFolders.RadioCheck = True
        Me.mnuSbFolders.Shortcut = System.Windows.Forms.Shortcut.CtrlF
        Me.mnuSbFolders.Text = "Folder Hierarchy"
        '
        'mnuResources
        '
        Me.mnuResources.Index = 3
        Me.mnuResources.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuInconsistancies, Me.mnuResourcesSep1, Me.mnuDefaultEditor})
        Me.mnuResources.Text = "Resources"
        '
        'mnuInconsistancies
        '
        Me.mnuInconsistancies.Index = 0
        Me.mnuInconsistancies.Shortcut = System.Windows.Forms.Shortcut.CtrlI
        Me.mnuInconsistancies.Text = "Inconsistancy Report"
        '
        'mnuResourcesSep1
        '
        Me.mnuResourcesSep1.Index = 1
        Me.mnuResourcesSep1.Text = "-"
        '
        'mnuDefaultEditor
        '
        Me.mnuDefaultEditor.Index = 2
        Me.mnuDefaultEditor.Text = "Set as Default Editor"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 4
        Me.mnuAbout.Text = "About"
        '
        'splMain
        '
        Me.splMain.BackColor = System.Drawing.Color.DarkBlue
        Me.splMain.Dock = System.Windows.Forms.DockStyle.Right
        Me.splMain.Location = New System.Drawing.Point(397, 0)
        Me.splMain.Name = "splMain"
        Me.splMain.Size = New System.Drawing.Size(3, 569)
        Me.splMain.TabIndex = 9
        Me.splMain.TabStop = False
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(794, 569)
        Me.Controls.Add(Me.trwTagViewer)
        Me.Controls.Add(Me.splMain)
        Me.Controls.Add(Me.navRight)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mnuMain
        Me.Name = "Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ADI"
        Me.navRight.ResumeLayout(False)
        Me.panMetaScanner.ResumeLayout(False)
        Me.xpcMetaScanner.ResumeLayout(False)
        Me.panRawData.ResumeLayout(False)
        Me.xpcHaloData.ResumeLayout(False)
        Me.xpcRawData.ResumeLayout(False)
        Me.grpSoundEditor.ResumeLayout(False)
        CType(Me.wmpSound, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSoundProperties.ResumeLayout(False)
        Me.grpBspEditor.ResumeLayout(False)
        Me.grpModelEditor.ResumeLayout(False)
        Me.grpBitmapEditor.ResumeLayout(False)
        Me.grpBitmapLod.ResumeLayout(False)
        CType(Me.sldBitmapLod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpBitmapProperties.ResumeLayout(False)
        Me.panTagEditor.ResumeLayout(False)
        Me.xpcUseless.ResumeLayout(False)
        Me.grpPlugin.ResumeLayout(False)
        Me.panMetaFunctions.ResumeLayout(False)
        Me.xpcMetaFunctions.ResumeLayout(False)
        Me.panInformation.ResumeLayout(False)
        Me.xplLeft.ResumeLayout(False)
        Me.xpcTagInfo.ResumeLayout(False)
        Me.xpcMapInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
