''' <summary>
''' What a library in the Libraries folder offers the editor. The editor creates the library's
''' DefaultControl, hands it the loaded map and tells it each tag that is selected.
''' </summary>
Namespace Global.Plugin_Interface
    Public Interface ILibrary
        ReadOnly Property IsVisible() As Boolean
    End Interface

    Public Interface IPluginLibrary
        Inherits ILibrary
        Sub LibraryLoad(ByRef iMap As Functions.Functions.HaloMapStruct)
        Sub TagChanged(ByVal iTag As Integer)
    End Interface
End Namespace
