' Stand-in for Managed DirectX (Microsoft.DirectX and Microsoft.DirectX.Direct3D), holding only what the
' callers use: the renderer keeps what it is handed and draws nothing; the matrix math is real.
Namespace Microsoft.DirectX

    Public Structure Vector3
        Public X, Y, Z As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single)
            X = valueX : Y = valueY : Z = valueZ
        End Sub
    End Structure

    ''' <summary>Row-vector 4x4 matrix, laid out as in Direct3D.</summary>
    Public Structure Matrix
        Public M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, M41, M42, M43, M44 As Single

        Public Shared Function Multiply(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Dim a() As Single = {left.M11, left.M12, left.M13, left.M14, left.M21, left.M22, left.M23, left.M24, left.M31, left.M32, left.M33, left.M34, left.M41, left.M42, left.M43, left.M44}
            Dim b() As Single = {right.M11, right.M12, right.M13, right.M14, right.M21, right.M22, right.M23, right.M24, right.M31, right.M32, right.M33, right.M34, right.M41, right.M42, right.M43, right.M44}
            Dim c(15) As Single
            For row As Integer = 0 To 3
                For col As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        c(row * 4 + col) += a(row * 4 + k) * b(k * 4 + col)
                    Next
                Next
            Next
            Dim m As Matrix
            m.M11 = c(0) : m.M12 = c(1) : m.M13 = c(2) : m.M14 = c(3)
            m.M21 = c(4) : m.M22 = c(5) : m.M23 = c(6) : m.M24 = c(7)
            m.M31 = c(8) : m.M32 = c(9) : m.M33 = c(10) : m.M34 = c(11)
            m.M41 = c(12) : m.M42 = c(13) : m.M43 = c(14) : m.M44 = c(15)
            Return m
        End Function

        Public Shared Function Translation(ByVal v As Vector3) As Matrix
            Dim m As Matrix
            m.M11 = 1 : m.M22 = 1 : m.M33 = 1 : m.M44 = 1
            m.M41 = v.X : m.M42 = v.Y : m.M43 = v.Z
            Return m
        End Function

        ''' <summary>Roll about Z, then pitch about X, then yaw about Y.</summary>
        Public Shared Function RotationYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single) As Matrix
            Dim cy As Single = CSng(Math.Cos(yaw)), sy As Single = CSng(Math.Sin(yaw))
            Dim cp As Single = CSng(Math.Cos(pitch)), sp As Single = CSng(Math.Sin(pitch))
            Dim cr As Single = CSng(Math.Cos(roll)), sr As Single = CSng(Math.Sin(roll))
            Dim m As Matrix
            m.M11 = cr * cy + sr * sp * sy : m.M12 = sr * cp : m.M13 = sr * sp * cy - cr * sy
            m.M21 = cr * sp * sy - sr * cy : m.M22 = cr * cp : m.M23 = sr * sy + cr * sp * cy
            m.M31 = cp * sy : m.M32 = -sp : m.M33 = cp * cy
            m.M44 = 1
            Return m
        End Function

        ''' <summary>Left-handed view matrix. A zero-length axis stays zero, as in D3DX.</summary>
        Public Shared Function LookAtLH(ByVal cameraPosition As Vector3, ByVal cameraTarget As Vector3, ByVal cameraUpVector As Vector3) As Matrix
            Dim z As Vector3 = Normalize(New Vector3(cameraTarget.X - cameraPosition.X, cameraTarget.Y - cameraPosition.Y, cameraTarget.Z - cameraPosition.Z))
            Dim x As Vector3 = Normalize(Cross(cameraUpVector, z))
            Dim y As Vector3 = Cross(z, x)
            Dim m As Matrix
            m.M11 = x.X : m.M12 = y.X : m.M13 = z.X
            m.M21 = x.Y : m.M22 = y.Y : m.M23 = z.Y
            m.M31 = x.Z : m.M32 = y.Z : m.M33 = z.Z
            m.M41 = -Dot(x, cameraPosition) : m.M42 = -Dot(y, cameraPosition) : m.M43 = -Dot(z, cameraPosition) : m.M44 = 1
            Return m
        End Function

        Private Shared Function Dot(ByVal a As Vector3, ByVal b As Vector3) As Single
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Function

        Private Shared Function Cross(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function

        Private Shared Function Normalize(ByVal v As Vector3) As Vector3
            Dim length As Single = CSng(Math.Sqrt(Dot(v, v)))
            If length = 0 Then Return v
            Return New Vector3(v.X / length, v.Y / length, v.Z / length)
        End Function
    End Structure

    ''' <summary>Locked buffer memory; keeps every value written, in order, in Values.</summary>
    Public Class GraphicsStream
        Public ReadOnly Values As New List(Of ValueType)

        Public Sub Write(ByVal value As ValueType)
            Values.Add(value)
        End Sub
    End Class

End Namespace

Namespace Microsoft.DirectX.Direct3D

    Public Enum ClearFlags
        Target = 1
    End Enum

    Public Enum Usage
        None = 0
    End Enum

    Public Enum Pool
        [Default] = 0
    End Enum

    <Flags()> Public Enum VertexFormats
        Transformed = &H4
        Normal = &H10
        Diffuse = &H40
    End Enum

    Public Enum LockFlags
        None = 0
    End Enum

    Public Enum PrimitiveType
        PointList = 1
    End Enum

    Public Enum SwapEffect
        Discard = 1
    End Enum

    Public Enum DeviceType
        Hardware = 1
    End Enum

    Public Enum CreateFlags
        SoftwareVertexProcessing = &H20
    End Enum

    Public Enum Cull
        None = 1
    End Enum

    Public Enum FillMode
        WireFrame = 2
    End Enum

    Public Enum DepthFormat
        D24S8 = 75
    End Enum

    Public Class CustomVertex
        Public Structure TransformedColored
            Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Diffuse
            Public X, Y, Z, Rhw As Single
            Public Color As Integer
        End Structure
    End Class

    Public Class PresentParameters
        Public Property Windowed As Boolean
        Public Property SwapEffect As SwapEffect
        Public Property EnableAutoDepthStencil As Boolean
        Public Property AutoDepthStencilFormat As DepthFormat
    End Class

    Public Class Transforms
        Public Property World As Matrix
    End Class

    Public Class RenderStates
        Public Property ZBufferEnable As Boolean
        Public Property Lighting As Boolean
        Public Property CullMode As Cull
        Public Property FillMode As FillMode
    End Class

    Public Class IndexBuffer
        Public Sub New(ByVal device As Device, ByVal sizeOfBufferInBytes As Integer, ByVal usage As Usage, ByVal pool As Pool, ByVal sixteenBitIndices As Boolean)
        End Sub

        ''' <summary>Holds no memory here, so there is nothing to release.</summary>
        Public Sub Dispose()
        End Sub
    End Class

    ''' <summary>Every Lock hands out the same stream, so what was written can be read back, until Dispose.</summary>
    Public Class VertexBuffer
        Private _stream As New GraphicsStream

        ''' <summary>
        ''' The constructor ignores every argument and allocates nothing, so numVerts, vertexFormat
        ''' and pool go unchecked, whereas Managed DirectX creates a device buffer of that size.
        ''' </summary>
        Public Sub New(ByVal typeVertexType As Type, ByVal numVerts As Integer, ByVal device As Device, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
        End Sub

        ''' <summary>
        ''' offsetToLock, sizeToLock and flags are ignored and no range is checked: the same
        ''' recording stream comes back each time, whereas Managed DirectX returns a stream over the
        ''' locked range of buffer memory.
        ''' </summary>
        Public Function Lock(ByVal offsetToLock As Integer, ByVal sizeToLock As Integer, ByVal flags As LockFlags) As GraphicsStream
            If _stream Is Nothing Then Throw New ObjectDisposedException("VertexBuffer")
            Return _stream
        End Function

        ''' <summary>Releases the buffer's memory; a later Lock throws ObjectDisposedException.</summary>
        Public Sub Dispose()
            _stream = Nothing
        End Sub

        Public Sub Unlock()
        End Sub
    End Class

    ''' <summary>Keeps its settings and draws nothing.</summary>
    Public Class Device
        Public ReadOnly Property Transform As New Transforms
        Public ReadOnly Property RenderState As New RenderStates
        Public Property VertexFormat As VertexFormats
        Public Property Indices As IndexBuffer

        ''' <summary>
        ''' Every argument is ignored and no Direct3D device is created, so construction succeeds
        ''' without graphics hardware, whereas Managed DirectX throws when the device cannot be
        ''' created.
        ''' </summary>
        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindow As Control, ByVal behaviorFlags As CreateFlags, ByVal presentationParameters As PresentParameters())
        End Sub

        ''' <summary>
        ''' This method and BeginScene, EndScene, Present, SetStreamSource and DrawPrimitives have
        ''' empty bodies, so nothing is drawn or presented to renderWindow.
        ''' </summary>
        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub

        Public Sub Present()
        End Sub

        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer)
        End Sub

        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
        End Sub
    End Class

    Public Class Mesh
        ''' <summary>
        ''' The file is never opened and options and device are ignored, so any path yields an empty
        ''' Mesh, whereas Managed DirectX loads the mesh from the file and throws if it cannot.
        ''' </summary>
        Public Shared Function FromFile(ByVal filename As String, ByVal options As Integer, ByVal device As Device) As Mesh
            Return New Mesh
        End Function
    End Class

End Namespace
