' Converts a value typed in one of several formats (number, float, tag, ASCII, pointer, script
' name) into hex text for the owning viewer to read. Each link's handler writes its result to
' HexValue, and a shared handler on every link closes the form. The owner form, the map data and
' TagIndex come from the constructor; the tag and pointer conversions rely on them.
Imports Microsoft.VisualBasic.compilerservices
Partial Public Class HexPropertiesForm

    Public Sub New(ByVal tagIndex As Integer, ByRef mapInfo As Functions.Functions.HaloMapStruct, ByRef ownerForm As MainForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        _owner = ownerForm
        mapData = mapInfo
        ' Only the pointer conversion uses this index, to pick the tag whose meta offset is added.
        Me.TagIndex = tagIndex
        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Holds what the viewer pushed until a link sets it; every link then closes the form.
    ''' </summary>
    Public HexValue As String

    Dim mapData As Functions.Functions.HaloMapStruct
    Dim _owner As MainForm
    Public TagIndex As Integer

#Region "Link Label Clicks"
    Private Sub ByteLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ByteLink.LinkClicked
        ' The text is parsed as a full Integer, so "200" gives "C8", but a negative entry yields
        ' eight hex digits.
        HexValue = Hex(CInt(ByteTextBox.Text))
    End Sub
    Private Sub ShortLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ShortLink.LinkClicked
        ' Hex of a negative Short wraps to four digits, e.g. "-1" gives "FFFF".
        HexValue = Hex(CShort(ShortTextBox.Text))
    End Sub

    Private Sub IntegerLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles IntegerLink.LinkClicked
        HexValue = Hex(CInt(IntegerTextBox.Text))
    End Sub

    Private Sub FloatLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles FloatLink.LinkClicked
        ' Reinterprets the single-precision bits as an Integer, so "1" gives "3F800000".
        HexValue = Hex(BitConverter.ToInt32(BitConverter.GetBytes(CSng(FloatTextBox.Text)), 0))
    End Sub

    Private Sub TagLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles TagLink.LinkClicked
        ' Expects the combo text as a four-character class followed by the name from the eighth
        ' character; shorter text makes Substring throw.
        HexValue = Hex(_owner.FindTagIndex(TagComboBox.Text.Substring(0, 4), TagComboBox.Text.Substring(7)))
    End Sub
    Private Sub HexLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles HexLink.LinkClicked
        HexValue = HexTextBox.Text
    End Sub

    Private Sub AsciiLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles AsciiLink.LinkClicked
        HexValue = ""
        For Each letter As Char In AsciiTextBox.Text
            ' Each character becomes its code padded to two digits, so "AB" gives "4142".
            HexValue &= HexViewerForm.PadHex(Hex(AscW(letter)), 2)
        Next
    End Sub

    Private Sub PointerLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles PointerLink.LinkClicked
        ' The sum is done as Long and narrowed with CInt, which throws if the typed offset plus
        ' map magic and meta offset leaves Integer range.
        HexValue = Hex(CInt(CLng(PointerTextBox.Text) + mapData.MapMagic + mapData.Tags(TagIndex).MetaOffset))
    End Sub

    Private Sub ScriptLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ScriptLink.LinkClicked
        Dim scriptIndex As Integer
        For scriptIndex = 0 To mapData.ScriptRefCount - 1
            If ScriptComboBox.Text = mapData.Scripts(scriptIndex) Then
                ' Stores the index as hex text, as the other links do, e.g. index 10 gives "A". The
                ' loop never stops early, so the last matching name wins; no match leaves HexValue
                ' unchanged.
                HexValue = Hex(scriptIndex)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles every link besides its specific handler.
    ''' </summary>
    Private Sub AnyLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ByteLink.LinkClicked, ShortLink.LinkClicked, IntegerLink.LinkClicked, FloatLink.LinkClicked, TagLink.LinkClicked, HexLink.LinkClicked, AsciiLink.LinkClicked, PointerLink.LinkClicked, ScriptLink.LinkClicked
        Me.Close()
    End Sub
#End Region

End Class
