' A plugin control that keeps the loaded map and, on each tag change, shows the tag's filename and
' type in its label, hiding itself for "mode" tags.
Option Explicit On 

Imports System.Windows.Forms
Imports Functions.Functions
Imports Plugin_Interface

Public Class DefaultControl
    Inherits System.Windows.Forms.UserControl
    Implements IPluginLibrary

    Dim Map As HaloMapStruct
    Dim Tag As Integer
    Dim Show As Boolean
    Dim Picture As Image

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub LibraryLoad(ByRef iMap As Functions.Functions.HaloMapStruct) Implements Plugin_Interface.IPluginLibrary.LibraryLoad
        Map = iMap
        Show = True
        ' The relative path resolves against the process's current directory.
        Picture = New Bitmap("Images/folder.ico")
    End Sub
    ''' <summary>
    ''' LibraryLoad must run first so Map is set, and iTag must be a valid index into Map.Tags.
    ''' </summary>
    Public Sub TagChanged(ByVal iTag As Integer) Implements Plugin_Interface.IPluginLibrary.TagChanged
        Tag = iTag
        If Map.Tags(Tag).TagType = "mode" Then
            Show = False
        Else
            Show = True
        End If
        Label1.Text = Map.Tags(Tag).Filename & vbCrLf & Map.Tags(Tag).TagType
    End Sub
    ''' <summary>
    ''' This is False only after TagChanged selects a "mode" tag.
    ''' </summary>
    Public ReadOnly Property IsVisible() As Boolean Implements Plugin_Interface.ILibrary.IsVisible
        Get
            Return Show
        End Get
    End Property

End Class
