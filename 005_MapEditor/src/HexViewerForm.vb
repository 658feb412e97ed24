''' <summary>
''' Shows one tag's meta data from the map file as hex text, four 4-byte words to a line, and lets
''' the user read a selection as other values. InterpretItem_Click reads a 2-, 4- or 8-digit
''' selection as byte, short, integer, float and characters, and asks the owning MainForm about tag
''' IDs, map-magic pointers and BSP pointers. It fills HexPropertiesForm with these values, shows it
''' modally and writes its HexValue back over the selection. The offset command turns the text
''' before the selection into a byte offset within the meta.
''' </summary>
Public Class HexViewerForm

    ''' <summary>
    ''' Holds every reading of one selection. Fields that a width does not set keep 0 or Nothing;
    ''' TagIndex is -1 unless the value is a tag's ID.
    ''' </summary>
    Public Structure ValueInfo
        Dim TagIndex As Integer 'An index to a tag
        Dim ByteValue As Byte 'One byte
        Dim HexText As String 'A string version of the hex value
        Dim IntValue As Integer 'A signed integer
        Dim ShortValue As Short 'A short
        Dim CharText As String 'letters
        Dim MetaPosition As Integer 'Possibly an offset
        Dim FloatValue As Single 'A float
        Dim ScriptName As String 'The script associated with the value
    End Structure

    ''' <summary>
    ''' Index into _map.Tags of the tag being shown; it picks both the bytes loaded and the meta
    ''' offset that pointers are measured from.
    ''' </summary>
    Public _tagIndex As Integer
    Private _map As Functions.Functions.HaloMapStruct
    Private _owner As MainForm

    Public Sub New(ByVal tagIndex As Integer, ByRef map As Functions.Functions.HaloMapStruct, ByRef owner As MainForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _tagIndex = tagIndex
        _map = map
        _owner = owner

    End Sub

    Private Sub HexViewerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' FileMode.Open throws if the map file does not exist.
        Dim reader As New System.IO.BinaryReader(New System.IO.FileStream(_map.MapFile, IO.FileMode.Open))

        Me.HexBox.Text = ""

        'Load it
        reader.BaseStream.Seek(_map.Tags(_tagIndex).MetaOffset, IO.SeekOrigin.Begin)
        ' Each pass reads one 4-byte word, so a 32-byte meta gives eight words on two lines.
        For i As Integer = 1 To _map.Tags(_tagIndex).MetaSize / 4
            ' ReadInt32 is little-endian, so file bytes 01 02 03 04 show as "04030201"; PadHex
            ' restores leading zeros that Hex drops, turning 1A into "0000001A".
            Dim hexstring As String = PadHex(Hex(reader.ReadInt32), 8)

            Me.HexBox.Text &= hexstring
            ' A line break after every fourth word and a space otherwise keeps 16 bytes to a line.
            If i Mod 4 = 0 Then
                Me.HexBox.Text &= vbCrLf
            Else
                Me.HexBox.Text &= " "
            End If
        Next

        reader.Close()
        reader = Nothing
    End Sub

    Private Sub InterpretItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles InterpretItem.Click
        Dim selection As String = Me.HexBox.SelectedText
        Dim info As New ValueInfo
        ' -1 means the value matched no tag; it stays so unless the 8-digit case finds one.
        info.TagIndex = -1

        ' Length counts every selected character, so a selection that takes in a space or line
        ' break will not match these widths.
        Select Case selection.Length
            Case 2
                info.HexText = selection
                ' The "&h" prefix makes CInt read hex, so "41" becomes 65 and ChrW gives "A".
                info.ByteValue = CByte(CInt("&h" & selection))
                info.CharText = ChrW(CInt("&h" & selection))
            Case 4
                info.HexText = selection
                ' Base-16 parsing wraps, so "FFFF" gives -1.
                info.ShortValue = Convert.ToInt16(selection, 16)

                info.CharText = ChrW(CInt("&h" & selection.Substring(0, 2))) & _
                         ChrW(CInt("&h" & selection.Substring(2, 2)))

                Try
                    ' A negative or too large index throws, and the catch shows "Unavailable."
                    ' instead.
                    info.ScriptName = _map.Scripts(info.ShortValue)
                Catch : info.ScriptName = "Unavailable."
                End Try
            Case 8
                info.HexText = selection
                ' "FFFFFFFF" gives -1, the same integer ReadInt32 produced when the text was
                ' loaded.
                info.IntValue = Convert.ToInt32(selection, 16)
                info.FloatValue = CLibrary.AdiHelpers.HexToFloat(selection)
                info.CharText = ChrW(CInt("&h" & selection.Substring(0, 2))) & _
                             ChrW(CInt("&h" & selection.Substring(2, 2))) & _
                             ChrW(CInt("&h" & selection.Substring(4, 2))) & _
                             ChrW(CInt("&h" & selection.Substring(6, 2)))
                If _owner.HasTagId(Convert.ToInt32(selection, 16)) Then
                    info.TagIndex = CInt(_owner.FindTagIndexById(Convert.ToInt32(selection, 16)))
                End If

                If _owner.IsInMapMagicRange(Convert.ToInt32(selection, 16)) Then
                    ' For example 0x1000 with magic 0x800 and meta offset 0x400 gives position
                    ' 0x400 within the tag.
                    info.MetaPosition = Convert.ToInt32(selection, 16) - _map.MapMagic - _map.Tags(_tagIndex).MetaOffset
                End If

                ' When the value is also in the BSP's range, this result replaces the map-magic
                ' one; any exception from the lookup keeps the earlier result.
                Try
                    If _owner.IsInMapRangeAt(Convert.ToInt32(selection, 16), _map.Bsp(_owner.FindBspIndexByTag(_tagIndex)).Magic) Then
                        info.MetaPosition = Convert.ToInt32(selection, 16) - _map.Bsp(_owner.FindBspIndexByTag(_tagIndex)).Magic - _map.Tags(_tagIndex).MetaOffset
                    End If
                Catch

                End Try
            Case Else
                ' Other lengths stop here without opening the dialog.
                MsgBox("Please select 2, 4, or 8 characters. (1, 2, or 4 bytes.)", MsgBoxStyle.Exclamation, "Damn You")
                Return
        End Select

        Dim frm As New HexPropertiesForm(_tagIndex, _map, _owner)

        'Push
        frm.HexValue = selection
        frm.AsciiTextBox.Text = info.CharText
        ' Fields the selected width never sets show as 0 or empty.
        frm.ByteTextBox.Text = CStr(info.ByteValue)
        frm.FloatTextBox.Text = CStr(info.FloatValue)
        frm.HexTextBox.Text = info.HexText
        frm.IntegerTextBox.Text = CStr(info.IntValue)
        frm.PointerTextBox.Text = CStr(info.MetaPosition)
        frm.ShortTextBox.Text = CStr(info.ShortValue)
        frm.ScriptComboBox.Text = info.ScriptName
        If info.TagIndex <> -1 Then frm.TagComboBox.Text = _map.Tags(info.TagIndex).Filename
        frm.ShowDialog()

        ' The dialog's HexValue replaces the selected text, so an unchanged value writes back the
        ' same digits.
        Me.HexBox.SelectedText = frm.HexValue
        frm = Nothing
    End Sub

    Private Sub HighlightItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HighlightItem.Click
        ' Only the displayed text is colored.
        Me.HexBox.SelectionColor = Color.Red
    End Sub

    Private Sub ValueInfoItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValueInfoItem.Click
        Dim textBefore As String = Me.HexBox.Text.Substring(0, Me.HexBox.SelectionStart)
        textBefore = Replace(textBefore, " ", "")
        textBefore = Replace(textBefore, vbCrLf, "")
        ' Removing vbLf after vbCrLf also drops any line feed stored without a carriage return.
        textBefore = Replace(textBefore, vbLf, "")
        ' Spaces and line breaks are stripped from the text before the selection, so its length
        ' counts hex digits; halved, it is the byte offset.
        MsgBox("Offset: 0x" & Hex(textBefore.Length >> 1), MsgBoxStyle.Information, "Information!")
    End Sub

    ''' <summary>
    ''' Prepends zeros until the string reaches Padding; a longer string passes unchanged, since the
    ''' loop then never runs.
    ''' </summary>
    Public Shared Function PadHex(ByVal digits As String, Optional ByVal Padding As Integer = 8) As String
        For i As Integer = 1 To Padding - (digits.Length)
            digits = "0" & digits
        Next
        PadHex = digits
    End Function

End Class
