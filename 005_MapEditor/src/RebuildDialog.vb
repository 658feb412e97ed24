Imports System.IO
Public Class RebuildDialog
    ' This form allows users to select meta files to rebuild into a Halo map

    ' Public vars
    Public BuildRequested As Boolean = False
    ''' <summary>
    ''' These stay Nothing until the matching file is chosen.
    ''' </summary>
    Public _scenarioPath As String
    Public _globalsPath As String
    Public _soulPath As String

    ' Processing...
    Public Sub New()
        ' Initalize components
        InitializeComponent()

        ' Add list items
        cmbFormat.Items.Add("Halo, Xbox")
        cmbFormat.Items.Add("Halo, PC")
        cmbFormat.Items.Add("Halo Custom Edition, PC")
        cmbFormat.Items.Add("Halo 2, Xbox")
    End Sub

    Private Sub lblScenario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblScenario.Click
        ' Get scenario window
        OpenFileDialog.FileName = "*.meta"
        OpenFileDialog.Filter = "Scenario File (*.meta)|*[scnr].meta|All Files (*.*)|*.*"
        If OpenFileDialog.ShowDialog = DialogResult.OK Then
            ' A meta file without its report beside it is refused, and the path stays as it was.
            If Not File.Exists(OpenFileDialog.FileName & ".data") Then MsgBox("No report (" & OpenFileDialog.FileName & ".data) was found for this file.", MsgBoxStyle.Exclamation, "Rebuild a Halo Map") : Exit Sub
            _scenarioPath = OpenFileDialog.FileName

            ' Read info report
            Dim read As New StreamReader(_scenarioPath & ".data")
            Dim current As String = read.ReadLine
            Dim fields() As String = Split(current, "|")
            ' The first line must contain a "|", or fields(1) is out of range; the label shows the
            ' second field.
            lblScenario.Text = fields(1)
            read.Close()

            ' Clean Up
            read = Nothing
        End If
    End Sub
    Private Sub lblGlobals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblGlobals.Click
        ' Get globals window
        OpenFileDialog.FileName = "*.meta"
        OpenFileDialog.Filter = "Globals File (*.meta)|*[matg].meta|All Files (*.*)|*.*"
        If OpenFileDialog.ShowDialog = DialogResult.OK Then
            ' A meta file without its report beside it is refused, and the path stays as it was.
            If Not File.Exists(OpenFileDialog.FileName & ".data") Then MsgBox("No report (" & OpenFileDialog.FileName & ".data) was found for this file.", MsgBoxStyle.Exclamation, "Rebuild a Halo Map") : Exit Sub
            _globalsPath = OpenFileDialog.FileName

            ' Read info report
            Dim read As New StreamReader(_globalsPath & ".data")
            Dim current As String = read.ReadLine
            Dim fields() As String = Split(current, "|")
            lblGlobals.Text = fields(1)
            read.Close()

            ' Clean Up
            read = Nothing
        End If
    End Sub

    Private Sub lblSoul_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSoul.Click
        ' Get soul window
        OpenFileDialog.FileName = "*.meta"
        OpenFileDialog.Filter = "Widget Collection File (*.meta)|*[Soul].meta|All Files (*.*)|*.*"
        If OpenFileDialog.ShowDialog = DialogResult.OK Then
            ' A meta file without its report beside it is refused, and the path stays as it was.
            If Not File.Exists(OpenFileDialog.FileName & ".data") Then MsgBox("No report (" & OpenFileDialog.FileName & ".data) was found for this file.", MsgBoxStyle.Exclamation, "Rebuild a Halo Map") : Exit Sub
            _soulPath = OpenFileDialog.FileName

            ' Read info report
            Dim read As New StreamReader(_soulPath & ".data")
            Dim current As String = read.ReadLine
            Dim fields() As String = Split(current, "|")
            lblSoul.Text = fields(1)
            read.Close()

            ' Clean Up
            read = Nothing
        End If
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        ' Start rebuilding!
        BuildRequested = True
        Me.Close()
    End Sub
    Private Sub lblFilename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblFilename.Click
        ' Save the map
        SaveFileDialog.FileName = "*.map"
        SaveFileDialog.Filter = "Halo Map File (*.map)|*.map|All Files (*.*)|*.*"
        ' The output path is kept only in the label text; cancelling leaves the previous text.
        If SaveFileDialog.ShowDialog = DialogResult.OK Then lblFilename.Text = SaveFileDialog.FileName
    End Sub
End Class
