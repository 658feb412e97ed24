' Declares the data records MainForm uses for map, bitmap, model and wave-header data, and loads
' plug-in libraries into the right-hand navigation bar. The libraries must be set up in order:
' LoadLibraryList reads the assemblies, ResolveLibraryNames finds each one's DefaultControl type,
' CreateLibraryInstances builds the controls, BuildNavigationPanes wraps each control in a hidden
' pane, and LoadLibraryPictures hands over the map and sizes the controls. These steps share
' _libraries, _libraryCount and _libraryPanes by index, so entry i and pane i always belong to the
' same library. Option Strict Off is what lets ControlInstance members such as TagChanged,
' LibraryLoad and Picture be called late-bound. Separate menu handlers open the map viewer and the
' map-build dialog, which collects referenced paths through BuildMap.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices


Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports TD.Eyefinder
Imports Functions.Functions


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Required Structs and Classes "

    ''' <summary>
    ''' Holds a 48-byte wave header. WriteHeader emits the fields in file order rather than
    ''' declaration order, and Read consumes them in that same order, so the two must be changed
    ''' together.
    ''' </summary>
    Public Structure WaveHeaderWriter
        Public Riff As String
        Public Wave As String
        Public Fmt As String
        Public FormatLength As Integer
        Public FormatTag As Short
        Public BitsPerSample As Short
        Public ExtraSize As Short
        Public SamplesPerBlock As Short
        Public DataId As String
        Public DataLength As Integer
        Public RiffLength As Integer
        Public Channels As Short
        Public SamplesPerSec As Integer
        Public AvgBytesPerSec As Integer
        Public BlockAlign As Short

        ''' <summary>
        ''' Fixes every header field for 4 bits per sample and derives the sizes from dataSize and
        ''' channelCount. For example, dataSize 1004 with 2 channels at 44100 gives DataLength 1000,
        ''' RiffLength 1044, AvgBytesPerSec 2*44100*4/8 = 44100 and BlockAlign 72.
        ''' </summary>
        Public Sub SetFormat(ByVal dataSize As Integer, ByVal channelCount As Integer, Optional ByVal sampleRate As Integer = 44100)
            Riff = "RIFF"
            Wave = "WAVE"
            Fmt = "fmt "
            ' FormatLength 20 matches the bytes WriteHeader emits from FormatTag through
            ' SamplesPerBlock.
            FormatLength = 20
            FormatTag = 105
            BitsPerSample = 4
            ExtraSize = 2
            SamplesPerBlock = 64
            DataId = "data"
            ' RiffLength is DataLength plus 44; both depend on this subtraction, so changing it
            ' shifts both length fields.
            DataLength = dataSize - 4
            RiffLength = DataLength + 44
            Channels = CShort(channelCount)
            SamplesPerSec = sampleRate
            ' The division is done in floating point and CInt rounds the result, so an odd
            ' channel-rate product such as 1*11025*4/8 = 5512.5 rounds to the even value 5512.
            AvgBytesPerSec = CInt(channelCount * SamplesPerSec * 4 / 8)
            BlockAlign = CShort(36 * channelCount)
        End Sub

        ''' <summary>
        ''' Tags are written byte by byte with Asc because BinaryWriter.Write(String) would add a
        ''' length prefix; integers and shorts go through BinaryWriter and come out little-endian.
        ''' </summary>
        Public Sub WriteHeader(ByRef bw As System.IO.BinaryWriter)
            Dim i As Integer
            For i = 1 To Riff.Length
                bw.BaseStream.WriteByte(CByte(Asc(Mid(Riff, i, 1))))
            Next i
            bw.Write(RiffLength)
            For i = 1 To Wave.Length
                bw.BaseStream.WriteByte(CByte(Asc(Mid(Wave, i, 1))))
            Next i
            For i = 1 To Fmt.Length
                bw.BaseStream.WriteByte(CByte(Asc(Mid(Fmt, i, 1))))
            Next i
            bw.Write(FormatLength)
            bw.Write(FormatTag)
            bw.Write(Channels)
            bw.Write(SamplesPerSec)
            bw.Write(AvgBytesPerSec)
            bw.Write(BlockAlign)
            bw.Write(BitsPerSample)
            bw.Write(ExtraSize)
            bw.Write(SamplesPerBlock)
            For i = 1 To DataId.Length
                bw.BaseStream.WriteByte(CByte(Asc(Mid(DataId, i, 1))))
            Next i
            bw.Write(DataLength)
        End Sub

        ''' <summary>
        ''' Reads the fields back in WriteHeader's order and does not check the RIFF, WAVE, fmt or
        ''' data tags, so a misaligned stream still fills every field.
        ''' </summary>
        Public Sub Read(ByRef br As System.IO.BinaryReader)
            Riff = New String(br.ReadChars(4))
            RiffLength = br.ReadInt32
            Wave = New String(br.ReadChars(4))
            Fmt = New String(br.ReadChars(4))
            FormatLength = br.ReadInt32
            FormatTag = br.ReadInt16
            Channels = br.ReadInt16
            SamplesPerSec = br.ReadInt32
            AvgBytesPerSec = br.ReadInt32
            BlockAlign = br.ReadInt16
            BitsPerSample = br.ReadInt16
            ExtraSize = br.ReadInt16
            SamplesPerBlock = br.ReadInt16
            DataId = New String(br.ReadChars(4))
            DataLength = br.ReadInt32
        End Sub
    End Structure

    Public Class MapSection
        Public Offset As Integer
        Public Length As Integer
        Public Type As Short
        Public Corner As Corner
        Private _mapReference As HaloMapStruct

        ''' <summary>
        ''' The map is stored only as a private reference, and assigning Nothing to the Corner
        ''' structure resets all of its fields to zero.
        ''' </summary>
        Public Sub New(ByRef mapData As HaloMapStruct)
            _mapReference = mapData
            Me.Corner = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Position and normal each occupy 12 bytes (three singles) and alpha occupies 4. The caller
    ''' chooses the order of the Read and Write calls, so a writer must call them in the same
    ''' sequence the reader used.
    ''' </summary>
    Public Structure Corner
        Public PositionX As Single
        Public PositionY As Single
        Public PositionZ As Single
        Public NormalX As Single
        Public NormalY As Single
        Public NormalZ As Single
        Public Alpha As Single

        Public Sub ReadPosition(ByRef br As System.IO.BinaryReader)
            PositionX = br.ReadSingle
            PositionY = br.ReadSingle
            PositionZ = br.ReadSingle
        End Sub

        Public Sub ReadNormal(ByRef br As System.IO.BinaryReader)
            NormalX = br.ReadSingle
            NormalY = br.ReadSingle
            NormalZ = br.ReadSingle
        End Sub

        Public Sub ReadAlpha(ByRef br As System.IO.BinaryReader)
            Alpha = br.ReadSingle
        End Sub

        Public Sub WritePosition(ByRef bw As System.IO.BinaryWriter)
            bw.Write(PositionX)
            bw.Write(PositionY)
            bw.Write(PositionZ)
        End Sub

        Public Sub WriteNormal(ByRef bw As System.IO.BinaryWriter)
            bw.Write(NormalX)
            bw.Write(NormalY)
            bw.Write(NormalZ)
        End Sub

        Public Sub WriteAlpha(ByRef bw As System.IO.BinaryWriter)
            bw.Write(Alpha)
        End Sub
    End Structure

    ''' <summary>
    ''' Filled in stages: Assembly by LoadLibraryList, AssemblyName and ControlType by
    ''' ResolveLibraryNames, and ControlInstance by CreateLibraryInstances.
    ''' </summary>
    Public Class LibraryEntry
        Public AssemblyName As System.Reflection.AssemblyName
        Public Assembly As System.Reflection.Assembly
        Public ControlType As System.Type
        Public ControlInstance As Object
    End Class

    Public Structure BspCollection
        Public Count As Integer
        Public Header As Reflexive
        Public Entries() As BitmapEntry
    End Structure

    Public Structure NamedRef
        Public Text2 As String
        Public Index As Integer
        Public Size As Integer
    End Structure

    Public Structure RawData
        Public Bytes() As Byte
    End Structure

    Public Structure ModelPart
        Public Name As String
        Public ChannelCount As Short
        Public Lengths() As Long
        Public Offsets() As Long
        Public Material As String
        Public PartSize As Long
    End Structure

    Public Structure IndexRange
        Public Start As Short
        Public Length As Short
        Public Min As Short
        Public Max As Short
        Public Values() As Integer
    End Structure

    Public Structure IndexList
        Public Indexes() As Integer
    End Structure

    ''' <summary>
    ''' Format records the element layout as an ElementKind, and Chunks holds raw byte ranges, each
    ''' carrying its Start and End positions.
    ''' </summary>
    Public Structure ImageRecord
        Public Kind As Short
        Public OffsetPosition As Integer
        Public RawOffset As Long
        Public RawSize As Integer
        Public Format As ElementKind
        Public Pixels() As Byte
        Public Header As Reflexive
        Public Chunks() As DataChunk
    End Structure

    Public Structure AnimationCollection
        Public Header As Reflexive
        Public Surfaces() As AnimationEntry
        Public Count As Integer
    End Structure

    Public Structure PluginEntry
        Public Group As String
        Public Path As String
        Public Title As String
        Public Offset As Integer
        Public Payload As Object
    End Structure

    Public Structure ScriptEntry
        Public Name As String
        Public Source As String
        Public Indexes()() As Integer
    End Structure

    ''' <summary>
    ''' Unset is -1 so it stays distinct from the three non-negative results.
    ''' </summary>
    Public Enum OperationResult As Integer
        [Default] = 0
        Primary = 1
        Secondary = 2
        Unset = -1
    End Enum

    Public Structure BitmapEntry
        Public Name As String
        Public PixelWidth As Short
        Public PixelHeight As Short
        Public PixelDepth As Short
        Public MarkerCount As Short
        Public FormatCode As Short
        Public Height As Short
        Public Depth As Short
        Public Layers As Short
        Public Frames As Short
        Public Rate As Short
        Public Offsets() As Long
        Public Sizes() As Integer
        Public Names() As String
        Public Columns As Short
        Public Blocks() As RawData
        Public Thumbnail As Image
        Public Reference As NamedRef
        Public Indexes As FaceIndexes
    End Structure

    Public Structure FaceIndexes
        Public DataPositions() As Integer
        Public RawPositions() As Integer
    End Structure

    Public Structure ExportOptions
        Public Id As Integer
        Public Flags As Byte
        Public Type As Byte
        Public Pad As Byte
        Public Mode As Byte
        Public Index As Short
        Public Alpha As Byte
        Public Green As Byte
        Public Offset As Integer
        Public Length As Integer
        Public Part As ModelPart
        Public Range As IndexRange
    End Structure

    Public Structure IntPair
        Public First As Integer
        Public Second As Integer
    End Structure

    Public Structure MetaInfo
        Public Count As Integer
        Public Header As Reflexive
        Public Images() As ImageRecord
    End Structure

    Public Structure DataChunk
        Public Start As Long
        Public [End] As Long
        Public Data() As Byte
    End Structure

    Public Structure AnimationEntry
        Public Bytes() As Byte
        Public OffsetPosition As Integer
        Public Offset As Long
        Public Count As Integer
        Public Format As ElementKind
    End Structure

    Public Structure BoundsInts
        Public MinX As Integer
        Public MinY As Integer
        Public MinZ As Integer
        Public MaxX As Integer
        Public MaxY As Integer
        Public MaxZ As Integer
    End Structure

    Public Enum ElementKind As Integer
        [Default] = 0
        Alternate = 1
        Extended = 2
    End Enum

#End Region

#Region " Fucking Libraries "

    ''' <summary>
    ''' Each non-blank line of Libraries\List.ini that does not begin with # names an assembly file,
    ''' relative to the Libraries folder, to load.
    ''' </summary>
    Public Sub LoadLibraryList()
        Dim sr As System.IO.StreamReader
        Dim line As String

        _libraryCount = 0
        ' Only the folder is created here; if List.ini itself is absent, the StreamReader
        ' constructor raises an exception.
        If Not Directory.Exists(Application.StartupPath & "\Libraries\") Then Directory.CreateDirectory(Application.StartupPath & "\Libraries\")
        sr = New StreamReader(Application.StartupPath & "\Libraries\List.ini")
        line = sr.ReadLine
        ' Reading stops at the first empty line as well as at end of file, because a Nothing line
        ' also compares equal to "".
        Do While line <> ""
            If line.Chars(0) <> "#" Then
                ReDim Preserve _libraries(_libraryCount + 1)
                _libraries(_libraryCount) = New LibraryEntry
                ' Assembly.LoadFrom raises an exception for a missing or invalid file, which ends
                ' the whole list load at that entry.
                _libraries(_libraryCount).Assembly = Reflection.Assembly.LoadFrom(Application.StartupPath & "\Libraries\" & line)
                _libraryCount = _libraryCount + 1
            End If
            line = sr.ReadLine
        Loop
        sr.Close()
    End Sub

    ''' <summary>
    ''' Builds each library's control type name from its assembly's simple name, with spaces turned
    ''' into underscores; for example, an assembly named "Tag Tools" is searched for the type
    ''' "Tag_Tools.DefaultControl".
    ''' </summary>
    Public Sub ResolveLibraryNames()
        Dim i As Integer
        For i = 0 To _libraryCount - 1
            _libraries(i).AssemblyName = _libraries(i).Assembly.GetName
            _libraries(i).ControlType = _libraries(i).Assembly.GetType(Replace(_libraries(i).AssemblyName.Name, " ", "_") & ".DefaultControl")
        Next i
    End Sub

    ''' <summary>
    ''' Activator.CreateInstance needs a public parameterless constructor on each DefaultControl
    ''' type.
    ''' </summary>
    Public Sub CreateLibraryInstances()
        Dim i As Integer
        For i = 0 To _libraryCount - 1
            _libraries(i).ControlInstance = Activator.CreateInstance(_libraries(i).ControlType)
        Next i
    End Sub

    ''' <summary>
    ''' Every pane shares the same location and size and starts hidden, so something else must set
    ''' Visible to switch between libraries.
    ''' </summary>
    Public Sub BuildNavigationPanes()
        Dim i As Integer
        ReDim _libraryPanes(_libraryCount)
        For i = 0 To _libraryCount - 1
            _libraryPanes(i) = New NavigationPane
            _libraryPanes(i).BackColor = Color.Transparent
            _libraryPanes(i).Controls.Add(_libraries(i).ControlInstance)
            _libraryPanes(i).Location = New System.Drawing.Point(1, 26)
            _libraryPanes(i).Name = "pan" & _libraries(i).AssemblyName.Name
            _libraryPanes(i).Size = New System.Drawing.Size(392, 488)
            _libraryPanes(i).TabIndex = 2
            _libraryPanes(i).Text = _libraries(i).AssemblyName.Name
            _libraryPanes(i).Visible = False
            GetRightNavigationBar.Controls.Add(_libraryPanes(i))
        Next i
    End Sub

    ''' <summary>
    ''' The Try sits inside the loop, so a failing library shows the message and the remaining
    ''' libraries still receive the new tag index; the message counts libraries from 1.
    ''' </summary>
    Public Sub NotifyTagChanged()
        Dim i As Integer
        For i = 0 To _libraryCount - 1
            Try
                _libraries(i).ControlInstance.TagChanged(SelectedTagIndex)
                ' A pane is enabled only while its library reports IsVisible for the newly
                ' selected tag.
                _libraryPanes(i).Enabled = _libraries(i).ControlInstance.IsVisible
            Catch
                MsgBox("Library number " & i + 1 & " is fucked up.", MsgBoxStyle.Critical, "Check Your Pants")
            End Try
        Next i
    End Sub

    'Call libraries LibraryLoad
    Public Sub LoadLibraryPictures()
        Dim i As Integer
        For i = 0 To _libraryCount - 1
            ' This call is outside the Try, so an exception from any library's LibraryLoad stops
            ' the loop, and ApplyPanelSizes is then skipped for all libraries.
            _libraries(i).ControlInstance.LibraryLoad(Map)

            Try
                ' If a library has no usable Picture, the error is swallowed and the pane keeps
                ' its previous LargeImage.
                _libraryPanes(i).LargeImage = CType(_libraries(i).ControlInstance.Picture, Image)
            Catch
            End Try
        Next i
        ApplyPanelSizes()
    End Sub

    ''' <summary>
    ''' Matches each control's size to its pane's current size; call it again after the panes are
    ''' resized.
    ''' </summary>
    Public Sub ApplyPanelSizes()
        Dim i As Integer
        For i = 0 To _libraryCount - 1
            _libraries(i).ControlInstance.Width = _libraryPanes(i).Width
            _libraries(i).ControlInstance.Height = _libraryPanes(i).Height
        Next i
    End Sub

    ''' <summary>
    ''' Each click builds a fresh StatusPanel for the current map; Show is modeless, so the window
    ''' stays open after the field reference is cleared.
    ''' </summary>
    Private Sub OnShowViewerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVE.Click
        MapBrowser = Nothing
        MapBrowser = New StatusPanel

        MapBrowser.LoadHaloMap(Map)
        MapBrowser.Show()

        MapBrowser = Nothing
    End Sub

    ''' <summary>
    ''' Must run before LoadMeshFile, which creates its device on PreviewForm.PreviewBox.
    ''' </summary>
    Public Sub ShowPreview()
        ' The form is only created here, not shown.
        PreviewForm = New BitmapPreviewForm
        PreviewForm.PreviewBox.SizeMode = PictureBoxSizeMode.Normal
        ' With SizeMode set to Normal, an image is drawn unscaled from the top-left corner of the
        ' 768 by 768 box.
        PreviewForm.PreviewBox.Size = New System.Drawing.Size(768, 768)
    End Sub

    ''' <summary>
    ''' Renders into PreviewForm.PreviewBox using a windowed device with a 24-bit depth and 8-bit
    ''' stencil buffer, so ShowPreview must already have run.
    ''' </summary>
    Public Sub LoadMeshFile(ByVal sMeshPath As String)
        Dim d3dDevice As Device
        Dim d3dMesh As Microsoft.DirectX.Direct3D.Mesh
        Dim presentParams As New PresentParameters
        presentParams.SwapEffect = SwapEffect.Discard
        presentParams.Windowed = True
        presentParams.EnableAutoDepthStencil = True
        presentParams.AutoDepthStencilFormat = DepthFormat.D24S8

        d3dDevice = New Device(0, DeviceType.Hardware, PreviewForm.PreviewBox, CreateFlags.SoftwareVertexProcessing, _
            New PresentParameters() {presentParams})

        ' Turning culling off draws both sides of every triangle, which keeps faces with either
        ' winding order visible.
        d3dDevice.RenderState.CullMode = Cull.None
        d3dDevice.RenderState.ZBufferEnable = True
        d3dMesh = Microsoft.DirectX.Direct3D.Mesh.FromFile(sMeshPath, 0, d3dDevice)
    End Sub

    ''' <summary>
    ''' The dialog is modal, so its fields are read only after it closes. A build runs only when
    ''' BuildRequested is set and the format text is exactly "Halo, Xbox".
    ''' </summary>
    Public Sub OpenMapBuildDialog()
        Dim frmImportRMD As New RebuildDialog

        frmImportRMD.ShowDialog()
        If frmImportRMD.BuildRequested Then
            Select Case frmImportRMD.cmbFormat.Text
                Case "Halo, Xbox"
                    BuildMap(frmImportRMD._scenarioPath, frmImportRMD._globalsPath, frmImportRMD._soulPath, frmImportRMD.lblFilename.Text, frmImportRMD.chkDiagnosticMode.Checked)
                Case Else
                    MsgBox("Unsupported map build format.", MsgBoxStyle.Critical, "Nice try...")
            End Select

        End If
        ' Forms shown with ShowDialog are not disposed when they close, so the dialog is released
        ' explicitly here.
        frmImportRMD.Dispose()
        frmImportRMD = Nothing
    End Sub

    ''' <summary>
    ''' Clears the cached map, then gathers references from the scenario, globals and soul files in
    ''' that order, all sharing one paths array and one count.
    ''' </summary>
    Public Sub BuildMap(ByVal scenarioPath As String, ByVal globalsPath As String, ByVal soulPath As String, ByVal sNewName As String, Optional ByVal bIsDebug As Boolean = False)
        Dim count As Integer
        Dim paths() As String
        Dim frmListSourceMaps As New ListForm
        Dim i As Integer

        _cachedMap = Nothing

        ' The collection starts with count 1 and a two-slot array (indexes 0 and 1).
        count = 1
        ReDim paths(1)
        CollectInterflexiveReferences(scenarioPath, paths, count, True)
        CollectInterflexiveReferences(globalsPath, paths, count, True)
        CollectInterflexiveReferences(soulPath, paths, count, True)

        ' In debug mode, each element of paths becomes a node in a modal list window, so the
        ' gathered references can be inspected.
        If bIsDebug = True Then
            For i = 0 To (paths.Length - 1)
                frmListSourceMaps.ListTree.Nodes.Add(paths(i))
            Next i
            frmListSourceMaps.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Handler for the rebuild-map menu item; all the work happens in OpenMapBuildDialog.
    ''' </summary>
    Private Sub OnOpenMapClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRebuildMap.Click
        OpenMapBuildDialog()
    End Sub

#End Region

End Class
