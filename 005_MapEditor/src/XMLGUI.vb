Namespace Global.Xml_Library

    ''' <summary>
    ''' The Meta Editor view of a tag described by Plugins\&lt;class&gt;.xml. It edits through
    ''' blueGuerilla's VisualTag and saves through its own button.
    ''' </summary>
    Public Class XMLGUI

        ''' <summary>
        ''' The tag's fields are read from map.Tags(tagIndex).MetaOffset, which the caller also
        ''' passes as metaOffset. A file that does not load as a template, or whose fields cannot
        ''' be read from this tag, leaves TagHandled False.
        ''' </summary>
        Public Sub New(ByVal map As Functions.Functions.HaloMapStruct, ByVal tagType As String, ByVal tagIndex As Integer, ByVal metaOffset As Integer)
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            Try
                PluginView.InitialCall(map, tagIndex, Application.StartupPath & "\Plugins\" & tagType & ".xml", MapEditor.TagEditor.TagMagic(map, tagIndex))
                m_TagHandled = True
            Catch
                m_TagHandled = False
            End Try
        End Sub

        Private m_TagHandled As Boolean

        Public ReadOnly Property TagHandled() As Boolean
            Get
                Return m_TagHandled
            End Get
        End Property

        ''' <summary>
        ''' Called by the host before it drops the control; disposes it and its child controls.
        ''' </summary>
        Public Sub Unload()
            Me.Dispose()
        End Sub

        Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
            PluginView.Save()
        End Sub
    End Class

End Namespace
