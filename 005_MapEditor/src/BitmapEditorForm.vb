' Sets up a form for choosing a brightness value for the owning MainForm. The constructor keeps
' the owner, switches the navigation pane's renderer to the Olive scheme and matches both
' backgrounds to it. Moving the track previews the chosen value, and clicking the link sends it to
' the owner's AdjustBrightness.
Imports TD.Eyefinder

Public Class BitmapEditorForm

    Private _owner As MainForm

    Public Sub New(ByRef owner As MainForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _owner = owner

        Dim renderer As Office2003Renderer
        renderer = Me.MainNavigation.Renderer
        renderer.ColorScheme = Office2003Renderer.Office2003ColorScheme.Olive
        Me.MainNavigation.Invalidate(True)
        Me.MainNavigation.BackColor = renderer.PaneBackgroundColor1
        Me.LuminosityTrack.BackColor = renderer.PaneBackgroundColor1
    End Sub

    Private Sub LuminosityTrack_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles LuminosityTrack.Scroll
        ' Red, green and blue all take the track's value, so the link shows a gray from black to
        ' white; FromArgb throws if the value falls outside 0 to 255.
        Me.LuminosityLink.BackColor = Color.FromArgb(255, Me.LuminosityTrack.Value, Me.LuminosityTrack.Value, Me.LuminosityTrack.Value)
    End Sub

    Private Sub LuminosityLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LuminosityLink.LinkClicked
        _owner.AdjustBrightness(Me.LuminosityTrack.Value)
    End Sub

End Class
