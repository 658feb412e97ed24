' Loads collision vertices for each BSP of a map file into arrays, then draws one BSP's vertices
' as points in a Direct3D wireframe view that sits on an MDI child form. The constructor creates
' the two child forms. Load then builds the device on the game view, reads every BSP's collision
' data with a BinaryReader and sizes a vertex buffer. Render copies the current BSP's vertices
' into a fresh vertex buffer on each paint, click, move, activation, key or mouse event, while
' keys and middle-button drags change the device's world matrix and DFile appends timestamped
' lines to a debug log while logging is on.
Imports Functions.Functions
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.IO
Public Class Xapien

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Device = Nothing

        MetadataEditor = New XapienMetadataEditor
        MetadataEditor.MdiParent = Me
        MetadataEditor.Show()

        ' GameView has to exist before Load, because InitGraphics binds the device to it and its
        ' KeyDown and MouseMove events drive the camera.
        GameView = New XapienGameView
        GameView.MdiParent = Me
        GameView.Show()
    End Sub

    Private WithEvents MetadataEditor As XapienMetadataEditor
    Private WithEvents Device As Device
    Private WithEvents GameView As XapienGameView
    ''' <summary>
    ''' Holds one entry per BSP of the map; Render and Load read only the entry at CurrentBsp, which
    ''' starts at 0.
    ''' </summary>
    Public StructureBsp() As StructureBspStruct
    Private CollisionBspIndex As IndexBuffer
    Private CollisionBspVertex As VertexBuffer
    Private m_MapStruct As HaloMapStruct
    ''' <summary>
    ''' Set true in Load and false after the last line in Closed; DFile writes nothing while it is
    ''' false.
    ''' </summary>
    Private LogFile As Boolean = False
    Private WriteLog As StreamWriter
    ''' <summary>
    ''' Only its type is used, to tell each vertex buffer what element it holds.
    ''' </summary>
    Private Vertex As CustomVertex.TransformedColored
    Private vertices As GraphicsStream
    Private CurrentBsp As Integer = 0
    ''' <summary>
    ''' Last pointer position over GameView, so a drag rotates by the change since the previous
    ''' event.
    ''' </summary>
    Private LastMouse As MousePos

#End Region

#Region " Xapien Variables "

    Structure MousePos
        Dim x As Integer
        Dim y As Integer
    End Structure

    ''' <summary>
    ''' Values are powers of two, but MoveCamera matches one value at a time, so a combination such
    ''' as Forward Or Left (5) moves nothing.
    ''' </summary>
    Enum MoveDirection As Integer
        Left = 1
        Right = 2
        Forward = 4
        Backward = 8
        Up = 16
        Down = 32
    End Enum

    Structure StructureBspStruct
        Dim CollisionVertexCount As Int32
        Dim CollisionBspReflexive As Reflexive
        Dim CollisionBsp() As CollisionBspStruct
    End Structure

    Structure CollisionBspStruct
        Dim VerticeReflexive As Reflexive
        Dim Vertices() As CustomVertex.TransformedColored
    End Structure

#End Region

#Region " Xapien Functions "

    ''' <summary>
    ''' Must run after InitLevelMesh has filled StructureBsp; before that the indexing throws, which
    ''' the event handlers catch and log.
    ''' </summary>
    Public Sub Render()
        If Device Is Nothing Then Return
        Device.Clear(ClearFlags.Target, Color.MidnightBlue, 1.0F, 0)
        Device.BeginScene()

        'This is Collision
        Vertex = Nothing
        ' The buffers of the previous call are released before new ones replace them.
        If CollisionBspIndex IsNot Nothing Then CollisionBspIndex.Dispose()
        If CollisionBspVertex IsNot Nothing Then CollisionBspVertex.Dispose()
        CollisionBspIndex = New IndexBuffer(Device, StructureBsp(CurrentBsp).CollisionVertexCount, Usage.None, Pool.Default, True)
        CollisionBspVertex = New VertexBuffer(Vertex.GetType, StructureBsp(CurrentBsp).CollisionVertexCount, Device, Usage.None, CustomVertex.TransformedColored.Format, Pool.Default)
        ' Locking offset 0 with size 0 maps the whole buffer; the loops below write vertices
        ' section by section in file order, which totals CollisionVertexCount because
        ' InitBspCollisionData summed the same counts.
        vertices = CollisionBspVertex.Lock(0, 0, LockFlags.None)

        For index1 As Integer = 0 To StructureBsp(CurrentBsp).CollisionBspReflexive.Count - 1
            For index2 As Integer = 0 To StructureBsp(CurrentBsp).CollisionBsp(index1).VerticeReflexive.Count - 1
                ' A failed write is logged and skipped, so the remaining vertices are still
                ' written.
                Try
                    vertices.Write(StructureBsp(CurrentBsp).CollisionBsp(index1).Vertices(index2))
                Catch ex As Exception
                    DFile("Error writing vertex to graphics stream: " & ex.Message)
                End Try
            Next
        Next
        CollisionBspVertex.Unlock()


        Device.Indices = CollisionBspIndex
        Device.SetStreamSource(0, CollisionBspVertex, 0)

        ' Each vertex is drawn as one point, so the point count equals the number of vertices
        ' written above.
        Device.DrawPrimitives(PrimitiveType.PointList, 0, StructureBsp(CurrentBsp).CollisionVertexCount)

        Device.EndScene()
        Device.Present()
    End Sub

    ''' <summary>
    ''' Each case post-multiplies the world matrix by a translation, so moves build on earlier ones;
    ''' Forward and Backward move along X and Y together, Left and Right along X and -Y. With the
    ''' keys' speed of 4, W adds (4, 4, 0) and A adds (4, -4, 0).
    ''' </summary>
    Public Sub MoveCamera(ByVal Direction As MoveDirection, Optional ByVal Speed As Single = 1.0F)
        Select Case Direction
            Case MoveDirection.Forward
                Device.Transform.World = Matrix.Multiply(Device.Transform.World, Matrix.Translation(New Vector3(Speed, Speed, 0)))
            Case MoveDirection.Backward
                Device.Transform.World = Matrix.Multiply(Device.Transform.World, Matrix.Translation(New Vector3(-Speed, -Speed, 0)))
            Case MoveDirection.Up
                Device.Transform.World = Matrix.Multiply(Device.Transform.World, Matrix.Translation(New Vector3(0, 0, Speed)))
            Case MoveDirection.Down
                Device.Transform.World = Matrix.Multiply(Device.Transform.World, Matrix.Translation(New Vector3(0, 0, -Speed)))
            Case MoveDirection.Left
                Device.Transform.World = Matrix.Multiply(Device.Transform.World, Matrix.Translation(New Vector3(Speed, -Speed, 0)))
            Case MoveDirection.Right
                Device.Transform.World = Matrix.Multiply(Device.Transform.World, Matrix.Translation(New Vector3(-Speed, Speed, 0)))
        End Select
    End Sub

    ''' <summary>
    ''' Angles are in radians and, like moves, pile onto the current world matrix.
    ''' </summary>
    Public Sub RotateCamera(ByVal Yaw As Single, ByVal Pitch As Single, ByVal Roll As Single)
        Device.Transform.World = Matrix.Multiply(Device.Transform.World, Matrix.RotationYawPitchRoll(Yaw, Pitch, Roll))
    End Sub

    ''' <summary>
    ''' Opens, appends to and closes Data\Debug.txt under the start-up folder on each call, so
    ''' nothing stays open between messages; each line is the current date and time, a colon and a
    ''' tab, then the message.
    ''' </summary>
    Public Sub DFile(ByVal Message As String)
        If LogFile = True Then
            WriteLog = New StreamWriter(Application.StartupPath & "\Data\Debug.txt", True)
            WriteLog.WriteLine(Date.Now.ToString & ":" & vbTab & Message)
            WriteLog.Close()
            WriteLog = Nothing
        End If
    End Sub

    Private Sub InitGraphics()
        Dim PresentParams As New PresentParameters
        PresentParams.Windowed = True
        PresentParams.SwapEffect = SwapEffect.Discard

        ' Adapter 0 with a hardware device in a window, presenting into GameView; with Discard the
        ' back buffer's content is not kept after Present.
        Device = New Device(0, _
                            Microsoft.DirectX.Direct3D.DeviceType.Hardware, _
                            GameView, _
                            CreateFlags.SoftwareVertexProcessing, _
                            New PresentParameters() {PresentParams})

        Device.RenderState.ZBufferEnable = True
        ' Lighting is off so each vertex shows the colour it carries; wireframe with no culling
        ' keeps every face visible from either side.
        Device.RenderState.Lighting = False
        Device.RenderState.CullMode = Cull.None
        Device.RenderState.FillMode = FillMode.WireFrame
        Device.VertexFormat = CustomVertex.TransformedColored.Format

        ' Looking from the origin along +Z with +Y up gives the identity, so the world starts untransformed.
        Device.Transform.World = Matrix.LookAtLH(New Vector3(0, 0, 0), New Vector3(0, 0, 1), New Vector3(0, 1, 0))
        Device.Clear(ClearFlags.Target, Color.MidnightBlue, 1.0F, 0)
        DFile("Create global Direct3D device succeded.")
    End Sub


    Private Sub Xapien_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Turned on before the first DFile so the whole loading sequence is logged.
        LogFile = True

        DFile("------------------")
        DFile("Xapien Version 1.0 alpha library loaded.")
        DFile("Begin loading sequence...")

        ' Graphics come first because the vertex buffer below needs the device, and the mesh comes
        ' after; it reads MapStruct, which must be set before the form loads.
        InitGraphics()
        InitLevelMesh()

        DFile("Creating vertex buffer to contain " & StructureBsp(CurrentBsp).CollisionVertexCount.ToString & " collision vertices.")
        Vertex = Nothing
        ' Render disposes this buffer and makes a new one on its first call.
        CollisionBspVertex = New VertexBuffer(Vertex.GetType, StructureBsp(CurrentBsp).CollisionVertexCount, Device, Usage.None, CustomVertex.TransformedColored.Format, Pool.Default)

        DFile("Loading sequence complete, ready for user input.")
    End Sub

    Private Sub Xapien_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        DFile("Exited.")
        ' Logged before logging is turned off, so "Exited." is the last line written.
        LogFile = False
    End Sub

    Private Sub Xapien_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Try
            Render()
        Catch ex As Exception
            DFile("Handled exception on paint rendering: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Clicks, moves, MDI child activation and form activation all redraw; exceptions are logged
    ''' rather than shown.
    ''' </summary>
    Private Sub Xapien_Clicked(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click, MyBase.Move, MyBase.MdiChildActivate, MyBase.Activated
        Try
            Render()
        Catch ex As Exception
            DFile("Handled exception on click/move rendering: " & ex.Message)
        End Try
    End Sub

#End Region

    Private Sub Xapien_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GameView.KeyDown
        Try
            ' R and Space both move up, and F and Shift both move down; any other key only
            ' redraws.
            Select Case e.KeyCode
                Case Keys.W
                    MoveCamera(MoveDirection.Forward, 4)
                Case Keys.S
                    MoveCamera(MoveDirection.Backward, 4)
                Case Keys.A
                    MoveCamera(MoveDirection.Left, 4)
                Case Keys.D
                    MoveCamera(MoveDirection.Right, 4)
                Case Keys.R
                    MoveCamera(MoveDirection.Up, 4)
                Case Keys.F
                    MoveCamera(MoveDirection.Down, 4)
                Case Keys.Space
                    MoveCamera(MoveDirection.Up, 4)
                Case Keys.ShiftKey
                    MoveCamera(MoveDirection.Down, 4)
            End Select
        Catch ex As Exception
            DFile("Handled exception on camera position edit: " & ex.Message & "...Could not move camera.")
        End Try
        Try
            Render()
        Catch ex As Exception
            DFile("Handled exception on click/move rendering: " & ex.Message)
        End Try
    End Sub

    Private Sub Xapien_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GameView.MouseMove
        If e.Button = MouseButtons.Middle Then
            ' VB's / is floating division, so a vertical move of 3 pixels gives 1.5 degrees each
            ' of pitch and roll, while 10 pixels across gives a yaw of 10 degrees, about 0.1745
            ' radians.
            Try
                ' Dragging with the middle button rotates by the mouse's movement since the last move,
                ' one degree a pixel.
                Device.Transform.World = Matrix.Multiply(Device.Transform.World, Matrix.RotationYawPitchRoll((e.X - LastMouse.x) * Math.PI / 180, (e.Y - LastMouse.y) / 2 * Math.PI / 180, (e.Y - LastMouse.y) / 2 * Math.PI / 180))
            Catch ex As Exception
                DFile("Handled exception on camera vector edit: " & ex.Message & "...Could not edit camera vector.")
            End Try
        End If
        ' Stored whether or not a button is down, so the first drag event measures from the
        ' previous position and not from an old one.
        LastMouse.x = e.X : LastMouse.y = e.Y

        Try
            Render()
        Catch ex As Exception
            DFile("Handled exception on click/move rendering: " & ex.Message)
        End Try
    End Sub

#Region " Xapien Properties "

    ''' <summary>
    ''' Must be assigned before the form loads, because Load reads the map file, BSP count, offsets
    ''' and Magic values from it.
    ''' </summary>
    Public Property MapStruct() As HaloMapStruct
        Get
            Return m_MapStruct
        End Get
        Set(ByVal Value As HaloMapStruct)
            m_MapStruct = Value
        End Set
    End Property

#End Region

#Region " Xapien Initiationalization "

    Private Sub InitLevelMesh()
        DFile("Loading level mesh...")
        ReDim StructureBsp(m_MapStruct.BspCount)
        For index As Integer = 0 To m_MapStruct.BspCount - 1
            ' Each BSP is read by its own call, which opens and closes the map file again; CShort
            ' throws on an index above 32767.
            InitBspCollisionData(CShort(index))
        Next
        DFile("Successfully loaded level mesh.")
    End Sub

    Private Sub InitBspCollisionData(ByVal BspIndex As Int16)
        DFile("Loading collision partition for state partition " & BspIndex.ToString & "...")

        Dim rD As BinaryReader
        Dim VertexTotal As Integer = 0
        ' FileMode.Open throws if the map file is missing, and the exception propagates out of
        ' Load.
        rD = New BinaryReader(New FileStream(m_MapStruct.MapFile, FileMode.Open))
        StructureBsp(BspIndex).CollisionBspReflexive.Location = 36
        StructureBsp(BspIndex).CollisionBspReflexive.Size = 64
        ' The collision header sits 36 bytes into the BSP data. Its count is read first, and the
        ' next Int32, less this BSP's Magic, becomes an offset that is later added to the BSP's
        ' own Offset.
        rD.BaseStream.Seek(m_MapStruct.Bsp(BspIndex).Offset + StructureBsp(BspIndex).CollisionBspReflexive.Location, SeekOrigin.Begin)
        StructureBsp(BspIndex).CollisionBspReflexive.Count = ReadEntryCount(rD, StructureBsp(BspIndex).CollisionBspReflexive.Size)
        StructureBsp(BspIndex).CollisionBspReflexive.Offset = rD.ReadInt32 - m_MapStruct.Bsp(BspIndex).Magic
        ReDim StructureBsp(BspIndex).CollisionBsp(StructureBsp(BspIndex).CollisionBspReflexive.Count)
        For index1 As Integer = 0 To StructureBsp(BspIndex).CollisionBspReflexive.Count - 1
            StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Location = 56
            StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Size = 16
            ' Section headers are 64 bytes apart, with the vertex header 56 bytes in. For example,
            ' with a collision Offset of 1000, section 2 and a BSP Offset of 5000, the seek goes
            ' to 1000 + 128 + 56 + 5000 = 6184.
            rD.BaseStream.Seek((StructureBsp(BspIndex).CollisionBspReflexive.Offset + (StructureBsp(BspIndex).CollisionBspReflexive.Size * index1)) + StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Location + m_MapStruct.Bsp(BspIndex).Offset, SeekOrigin.Begin)
            StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Count = ReadEntryCount(rD, StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Size)
            StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Offset = rD.ReadInt32 - m_MapStruct.Bsp(BspIndex).Magic
            VertexTotal = VertexTotal + StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Count
            ReDim StructureBsp(BspIndex).CollisionBsp(index1).Vertices(StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Count)
            For index2 As Integer = 0 To StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Count - 1
                ' Vertices are 16 bytes apart and the first 12 bytes are X, Y and Z. For example,
                ' vertex 3 starts at Offset + 48, past the section's own offset.
                rD.BaseStream.Seek(StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Offset + (StructureBsp(BspIndex).CollisionBsp(index1).VerticeReflexive.Size * index2) + m_MapStruct.Bsp(BspIndex).Offset, SeekOrigin.Begin)
                StructureBsp(BspIndex).CollisionBsp(index1).Vertices(index2).X = rD.ReadSingle
                StructureBsp(BspIndex).CollisionBsp(index1).Vertices(index2).Y = rD.ReadSingle
                StructureBsp(BspIndex).CollisionBsp(index1).Vertices(index2).Z = rD.ReadSingle
                ' -1 sets all 32 bits of the packed colour, giving opaque white.
                StructureBsp(BspIndex).CollisionBsp(index1).Vertices(index2).Color = -1
                StructureBsp(BspIndex).CollisionBsp(index1).Vertices(index2).Rhw = 1.0F
            Next
        Next
        ' This total sizes the vertex buffers and sets the point count in Render.
        StructureBsp(BspIndex).CollisionVertexCount = VertexTotal

        rD.Close()
        rD = Nothing

        DFile("Successfully loaded collision partition for state partition " & BspIndex.ToString & ".")
    End Sub

    ''' <summary>
    ''' Reads an Int32 count and accepts it only from 0 up to the number of EntrySize-byte entries
    ''' that could fit in the whole file; a 6400-byte file allows at most 100 entries of 64 bytes or
    ''' 400 of 16. An invalid count closes the reader before throwing, so the caller's file is
    ''' released.
    ''' </summary>
    Private Shared Function ReadEntryCount(ByVal rD As BinaryReader, ByVal EntrySize As Integer) As Int32
        Dim Count As Int32 = rD.ReadInt32
        If Count < 0 OrElse Count > rD.BaseStream.Length \ EntrySize Then
            rD.Close()
            Throw New IOException("Invalid entry count " & Count.ToString & " in map file.")
        End If
        Return Count
    End Function

#End Region

End Class
