
''' <summary>The libraries (blueGuerilla, Test Library, Xapien) on a generated Halo 2 map.</summary>
Public Class LibraryTests
    Private Shared Function LoadedHalo2(Optional ByVal WithBsp As Boolean = False, Optional ByVal WithModel As Boolean = False) As HaloMapStruct
        Dim Map As New HaloMapStruct
        Map.MapFile = TestMaps.WriteHalo2(WithBsp, WithModel)
        Map.Load()
        Return Map
    End Function

    ''' <summary>A plugin template for the scnr tag: float, integer and string reference at their offsets.</summary>
    Private Shared Function OpenScenario(ByVal Map As HaloMapStruct) As blueGuerilla.VisualTag
        Dim Template As String = Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N") & ".xml")
        File.WriteAllText(Template, "<scnr name=""Scenario"" size=""0x240"">" &
                                    "<value type=""float"" name=""Scale"" offset=""0x10""/>" &
                                    "<value type=""integer"" name=""Count"" offset=""0x14""/>" &
                                    "<value type=""stringref"" name=""Name"" offset=""0x20""/></scnr>")
        Dim Editor As New blueGuerilla.VisualTag
        Editor.InitialCall(Map, 0, Template, Map.MapMagic)
        Return Editor
    End Function

    Private Shared Function Field(ByVal Editor As blueGuerilla.VisualTag, ByVal Item As Integer) As TextBox
        Return Ui.AllControls(Editor).OfType(Of TextBox).Single(Function(Box) CInt(Box.Tag) = Item)
    End Function

    <Fact>
    Sub VisualTagShowsTheScenarioValues()
        Dim Map As HaloMapStruct = LoadedHalo2()
        Using Editor As blueGuerilla.VisualTag = OpenScenario(Map)
            Assert.Equal(TestMaps.ScnrFloat, CSng(Field(Editor, 0).Text))
            Assert.Equal(TestMaps.ScnrInteger, CInt(Field(Editor, 1).Text))
            ' The string reference word is split into length and index; the index names Scripts(1).
            Dim Reference As blueGuerilla.VisualReference = Ui.AllControls(Editor).OfType(Of blueGuerilla.VisualReference).Single
            Assert.Equal(1, Reference.Value)
            Assert.Contains(TestMaps.Scripts(1), Ui.AllControls(Reference).OfType(Of ComboBox).Select(Function(Box) Box.Text))
        End Using
    End Sub

    <Fact>
    Sub VisualTagSavesChangedValuesIntoTheMap()
        Dim Map As HaloMapStruct = LoadedHalo2()
        Using Editor As blueGuerilla.VisualTag = OpenScenario(Map)
            Field(Editor, 0).Text = "-3.75"
            Field(Editor, 1).Text = "4321"
            Editor.Save()
        End Using
        Dim Bytes() As Byte = File.ReadAllBytes(Map.MapFile)
        Assert.Equal(-3.75F, BitConverter.ToSingle(Bytes, TestMaps.ScnrAt + &H10))
        Assert.Equal(4321, BitConverter.ToInt32(Bytes, TestMaps.ScnrAt + &H14))
    End Sub

    <Fact>
    Sub TestLibraryHidesItselfForModelTagsOnly()
        Dim Map As HaloMapStruct = LoadedHalo2(WithModel:=True)
        Dim WorkDir As String = Path.Combine(TestMaps.Folder, Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(WorkDir, "Images"))
        Using Icon As New Bitmap(16, 16)
            Icon.Save(Path.Combine(WorkDir, "Images", "folder.ico"), Imaging.ImageFormat.Png)
        End Using
        Dim Before As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = WorkDir
        Try
            Dim Library As Plugin_Interface.IPluginLibrary = New Test_Library.DefaultControl
            Library.LibraryLoad(Map)
            Assert.Contains("mode", Map.Tags.Select(Function(T) T.TagType))
            For i As Integer = 0 To Map.TagCount - 1
                Library.TagChanged(i)
                Assert.Equal(Map.Tags(i).TagType <> "mode", Library.IsVisible)
            Next
        Finally
            Environment.CurrentDirectory = Before
        End Try
    End Sub

    ''' <summary>Xapien logs into StartupPath\Data while it is open; the folder is made for it if missing.</summary>
    <Fact>
    Sub XapienLoadsAndDrawsTheCollisionVertices()
        Dim Map As HaloMapStruct = LoadedHalo2(WithBsp:=True)
        Dim DataDir As String = Path.Combine(Application.StartupPath, "Data")
        Dim MadeDataDir As Boolean = Not Directory.Exists(DataDir)
        Directory.CreateDirectory(DataDir)
        Try
            Using View As New Xapien.Xapien
                View.MapStruct = Map
                View.Show()
                Application.DoEvents()
                Dim Section As Xapien.Xapien.StructureBspStruct = View.StructureBsp(0)
                Assert.Equal(TestMaps.Vertices.Length, Section.CollisionVertexCount)
                Assert.Equal(TestMaps.Vertices, Section.CollisionBsp(0).Vertices.Take(TestMaps.Vertices.Length).Select(Function(V) New Single() {V.X, V.Y, V.Z}))
                View.Render()
                ' The stand-in's vertex buffer keeps what Render streamed into it.
                Dim Stream As Microsoft.DirectX.GraphicsStream = CType(GetType(Xapien.Xapien).GetField("vertices", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(View), Microsoft.DirectX.GraphicsStream)
                Assert.Equal(TestMaps.Vertices, Stream.Values.Cast(Of Microsoft.DirectX.Direct3D.CustomVertex.TransformedColored).Select(Function(V) New Single() {V.X, V.Y, V.Z}))
            End Using
        Finally
            If MadeDataDir Then Directory.Delete(DataDir, True)
        End Try
    End Sub
End Class
