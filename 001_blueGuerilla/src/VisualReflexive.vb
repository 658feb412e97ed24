Option Compare Text

Imports System.IO
Imports System.Xml
Imports CLibrary.AdiHelpers

''' <summary>
''' Option Compare Text makes every string comparison in this file case-insensitive, so type names,
''' attribute names, the "0x" prefix and "sbsp" match in any letter case.
''' </summary>
Public Class VisualReflexive

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

    'Variables
    Private ipCurrentTagType As Integer              'Current tag type, metas are different, as they have no type.
    Private ipCurrentMap As Functions.Functions.HaloMapStruct 'Current map structure.

    Private ixmlChildNodes As XmlNodeList            'XmlNodeList to read the XML.
    Private ipFileLoc As Integer                     'Holds the pointer position for us changing at will in the bin file.
    Private ipBlockSize As Integer                   'Holds the total size of the item we are reading (slight modification for repeating fields).
    Private ipNumber As Integer                      'Holds the total number of blocks that belong to our structure.
    Private ipParentSize As Integer                  'Stores the total size of the parent, for calculating repeating fields and lengths.
    Private ipParentOffset As Integer                'Holds the parent offset, for relative loc calc.
    Private ipParentBlock As Integer                 'Holds the current parent block.
    Private mFirst As Boolean                        'Bool value telling us whether this is the root reflexive.
    Private iFirstStruct As Functions.Functions.Reflexive       'Holds variables that the base reflexive will need. (seperate so as to not pass them)
    Private mItems() As BlockItem                    'Holds the array of Structures to be displayed.
    Private mBlocks() As Block                       'Holds the information about the blocks.

    ''' <summary>
    ''' Subtracted from stored pointers to turn them into map positions.
    ''' </summary>
    Private mMagic As Long

    ''' <summary>
    ''' One field of a block, as described by a value element.
    ''' </summary>
    Public Structure BlockItem 'This structure holds the different items in this block.
        Dim Lbl As Label            'Holds the label associated with this control. (description label)
        Dim Type As String          'Holds the type of control : integer, float, string32, etc.
        Dim Name As String          'Holds the name of the control.
        Dim Value As Object         'Holds the control value.
        Dim Size As Integer         'Holds the size of the control.
        Dim [Class] As String       'Holds a string value that tells what type of tag (class) this references.
        Dim Location As Integer     'Holds the offset of the control value.
        Dim Container As Control    'Holds the actual control, so as to make use of it on the fly like the others.
        Dim Description As String   'Holds description.

        ''' <summary>
        ''' Unknown attributes are ignored. A missing attribute leaves its field at the default,
        ''' e.g. Location 0.
        ''' </summary>
        Public Sub LoadStruct(ByVal Struct As XmlNode) 'This loads the item structure!

            Dim i As Integer
            Dim nam As String
            Dim att As XmlAttributeCollection = Struct.Attributes

            For i = 0 To att.Count - 1
                nam = att.Item(i).Name
                If nam = "name" Then
                    Name = att.Item(i).InnerText
                ElseIf nam = "offset" Then
                    Try
                        ' A "0x" prefix means hex, anything else decimal, so "0x1C" gives 28. Text
                        ' shorter than two characters makes Substring throw, and the Catch then
                        ' parses it as decimal, so "8" gives 8.
                        If att.Item(i).InnerText.Substring(0, 2) = "0x" Then
                            Location = Convert.ToInt32(att.Item(i).InnerText.Substring(2), 16)
                        Else
                            Location = Convert.ToInt32(att.Item(i).InnerText, 10)
                        End If
                    Catch
                        Location = Convert.ToInt32(att.Item(i).InnerText, 10)
                    End Try
                ElseIf nam = "size" Then
                    Size = Convert.ToInt32(att.Item(i).InnerText, 10)
                ElseIf nam = "info" Then
                    Description = att.Item(i).InnerText
                ElseIf nam = "type" Then
                    Type = att.Item(i).InnerText
                ElseIf nam = "class" Then
                    [Class] = att.Item(i).InnerText
                End If
            Next

        End Sub

    End Structure
    ''' <summary>
    ''' One repeat; its items carry absolute map positions used for write-back.
    ''' </summary>
    Public Structure Block 'This structure tells us what is in this reflexive.
        Dim Offset As Long            'The Offset of this particular block.
        Dim Size As Integer           'The Size of this particular block.
        Dim Items() As BlockItem    'The items contained within this block.
    End Structure

    ''' <summary>
    ''' Builds the controls for one reflexive from its XML node and loads its values. Runs once at
    ''' creation, and again for each child whenever the parent's selected block changes.
    ''' </summary>
    Public Sub InitialCall(ByRef iMap As Functions.Functions.HaloMapStruct, ByVal iTag As Integer, ByRef iNode As XmlNode, ByVal iParentSize As Integer, ByVal mMagic As Long, Optional ByVal iParentOffset As Integer = 0, Optional ByVal iRoot As Boolean = False)

        Dim mOptions() As VisualEnumerator.ItemStruct               'Array holdign options for datavalue enumerations.
        Dim mXmlAtt As XmlAttributeCollection                       'This variable is a type of XML attribute collection, to make reading it easier.
        ipCurrentTagType = iTag                                     'Sets the current tag type.
        ipCurrentMap = iMap                                         'Sets the current map.
        mFirst = iRoot                                              'Sets the first bool.
        ixmlChildNodes = iNode.ChildNodes                           'Sets the current nodes known selves.
        ipParentOffset = iParentOffset                              'Sets the parent offset value.
        ' The parameter shadows the field, so Me. is needed here; everywhere else in this method,
        ' mMagic is the parameter.
        Me.mMagic = mMagic                                          'Sets the magic value.
        ' The root keeps its list. A nested reflexive rebuilds it from the count read below, since
        ' InitialCall runs again each time the parent block changes.
        If Not mFirst Then cmbBlock.Items.Clear()                   'Clear the combo box, as we aren't the root.
        Dim mCurrent As Integer                                     'Holds the current height of the current block.
        mCurrent = Me.pnlHeader.Height + 8                          'Calculates current height of the current block.
        ' A nested reflexive is built again on each parent block change, so the controls of the last
        ' build go first and its height starts again from the header.
        If Not mFirst AndAlso mItems IsNot Nothing Then
            For Each Old As BlockItem In mItems
                If Old.Container IsNot Nothing Then Old.Container.Dispose()
                If Old.Lbl IsNot Nothing Then Old.Lbl.Dispose()
            Next
            Me.Height = mCurrent
        End If
        ' Entries are indexed by XML child position, so a control's Tag leads straight back to its
        ' entry. The extra slot and any child that is neither struct nor value keep an entry with
        ' no Type, which every Select Case skips.
        ReDim mItems(ixmlChildNodes.Count)                          'Redimension the size of the dim'd variable. +1 for extra values.
        mXmlAtt = iNode.Attributes                                  'Collects the XML attributes.
        For i As Integer = 0 To mXmlAtt.Count - 1                   'Loop through the XML attributes.
            Select Case mXmlAtt.Item(i).Name                        'Select the name of the attribute, they effect different things.
                Case "name"                                         'This is the name attribute, it effects the header name.
                    Me.lblName.Text = mXmlAtt.Item(i).InnerText     'Sets the header name.
                Case "info"                                         'This is the info attribute, it effects the header description.
                    Me.lblDescription.Text = mXmlAtt.Item(i).InnerText 'Sets the header description.
                Case "offset"
                    Try
                        If mXmlAtt.Item(i).InnerText.Substring(0, 2) = "0x" Then
                            ipFileLoc = Convert.ToInt32(mXmlAtt.Item(i).InnerText.Substring(2), 16)
                        Else
                            ipFileLoc = Convert.ToInt32(mXmlAtt.Item(i).InnerText, 10)
                        End If
                    Catch
                        Try
                            ipFileLoc = Convert.ToInt32(mXmlAtt.Item(i).InnerText, 10) 'If Failed, eat the exception and try again. 
                        Catch Ex As Exception
                            ' On failure, ipFileLoc keeps its previous value and loading carries
                            ' on.
                            MsgBox("Failed to load item offset: " & Ex.Message, MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "You're Boned...")
                        End Try
                    End Try
                    If Not mFirst Then
                        Dim BR As New BinaryReader(New FileStream(ipCurrentMap.MapFile, FileMode.Open))
                        ' Non-root headers sit at MetaOffset plus the parent-relative offset plus
                        ' this field's own offset.
                        BR.BaseStream.Seek(ipCurrentMap.Tags(ipCurrentTagType).MetaOffset + ipParentOffset + ipFileLoc, SeekOrigin.Begin) 'Seeks to the beginning of this block.
                        iFirstStruct.Location = CInt(BR.BaseStream.Position)
                        ' The bound check uses ipBlockSize as it stands now. It uses this block's
                        ' own size only when the size attribute comes before offset in the XML;
                        ' otherwise it uses the value from an earlier call, or zero.
                        iFirstStruct.Count = CheckedCount(BR.ReadInt32(), BR.BaseStream.Length) 'Takes the count for the reflexive.
                        ' A reflexive header is a 32-bit count followed by a 32-bit pointer.
                        ' Subtracting the magic turns the pointer into a map position, e.g.
                        ' 0x40441000 - 0x40440000 = 0x1000.
                        iFirstStruct.Offset = BR.ReadInt32() - mMagic 'Takes the offset for the reflexive, corrected for the magic.
                        ipNumber = iFirstStruct.Count
                        BR.Close()
                        BR = Nothing

                        'check how many iterations to add to combobox
                        For j As Integer = 0 To iFirstStruct.Count - 1
                            ' Entries are the repeat indices as text; the change handlers convert
                            ' cmbBlock.Text back to an index.
                            cmbBlock.Items.Add(CStr(j)) 'Add to the combo box.
                        Next
                    End If
                Case "size"
                    Try
                        If mXmlAtt.Item(i).InnerText.Substring(0, 2) = "0x" Then
                            ipBlockSize = Convert.ToInt32(mXmlAtt.Item(i).InnerText.Substring(2), 16)
                        Else
                            ipBlockSize = Convert.ToInt32(mXmlAtt.Item(i).InnerText, 10) 'Converts to int (base 10)
                        End If
                    Catch
                        Try
                            ipBlockSize = Convert.ToInt32(mXmlAtt.Item(i).InnerText, 10)
                        Catch Ex As Exception
                            MsgBox("Sort of handled exception: " & Ex.Message, MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical, "Exc3ption!")
                        End Try
                    End Try
                    iFirstStruct.Size = ipBlockSize
            End Select
        Next
        For i As Integer = 0 To ixmlChildNodes.Count - 1 'Counts all attributes that need to be added.
            Select Case ixmlChildNodes.Item(i).Name
                Case "struct" 'If "struct" is found, do the following...
                    mItems(i).Type = "struct"
                    Dim Curr As VisualReflexive                                                 'Creates a temp für use.
                    mItems(i).Container = New VisualReflexive                                   'Makes a new visual reflexive to hold the struct.
                    Curr = mItems(i).Container                                                  'Shortens the object to make typing ridiculous amounts of stuff slightly easier.
                    Curr.Location = New Point(8, mCurrent)                                      'Sets its screen location.
                    If mFirst Then
                        ' The root passes no parent offset, so the child's header is read at
                        ' MetaOffset plus its own offset.
                        Curr.InitialCall(ipCurrentMap, ipCurrentTagType, ixmlChildNodes(i), ipBlockSize, mMagic)
                    Else 'This is called if it is not the root reflexive.
                        ' The child's parent offset is made relative to the tag's meta, because
                        ' the child's InitialCall adds MetaOffset back when it seeks. Offset is
                        ' already a map position, so this reflexive's own parent offset is not
                        ' added. With Offset 0x5000, MetaOffset 0x4000, repeat 2 and size 0x30,
                        ' this gives 0x1000 + 0x60 = 0x1060. sbsp offsets are passed unchanged.
                        Curr.InitialCall(ipCurrentMap, ipCurrentTagType, ixmlChildNodes(i), ipBlockSize, mMagic, CInt(iFirstStruct.Offset - CInt(IIf(Not ipCurrentMap.Tags(ipCurrentTagType).TagType = "sbsp", ipCurrentMap.Tags(ipCurrentTagType).MetaOffset, 0))) + CInt(IIf(cmbBlock.Text = "", 0, cmbBlock.Text)) * ipBlockSize) 'calculates the actual offset on the fly... large equation for large cases, messy yet flexible.
                    End If
                    ' mCurrent and Me.Height grow together. Each control is stacked below the last
                    ' with an 8-pixel gap, and single-row controls take 32 pixels.
                    mCurrent += Curr.Height + 8 'Increases the current location to be used in the next calculation.
                    Me.Height = Me.Height + Curr.Height + 8 'Increases the total height of the current block.
                    pnlMain.Controls.Add(Curr) 'Adds the control to the panel which contains everything in this block.
                Case "value"
                    mItems(i).LoadStruct(ixmlChildNodes(i)) 'Loads the structure in the current place in the array.
                    Select Case mItems(i).Type 'Selects what type the current structure is (previously loaded)
                        Case "integer", "string32", "short", "float", "real" 'If integer, string32, short, float or real
                            mItems(i).Container = New TextBox
                            With CType(mItems(i).Container, TextBox)
                                .BorderStyle = BorderStyle.FixedSingle
                                .BackColor = Color.PowderBlue
                                .Size = New Size(120, 24)
                                .Location = New Point(8, mCurrent)
                                .Tag = i
                            End With
                            mItems(i).Lbl = New Label
                            mItems(i).Lbl.Location = New Point(136, mCurrent)
                            mItems(i).Lbl.Size = New Size(Me.Width - 68, 24)
                            mItems(i).Lbl.TextAlign = ContentAlignment.MiddleLeft
                            mItems(i).Lbl.Text = mItems(i).Name
                            ToolTips.SetToolTip(mItems(i).Lbl, IIf(mItems(i).Description = "", "No Description Avaliable.", mItems(i).Description))
                            mCurrent += 32
                            Me.Height = Me.Height + 32
                            pnlMain.Controls.Add(mItems(i).Container)
                            mItems(i).Container.BringToFront()
                            pnlMain.Controls.Add(mItems(i).Lbl)
                            mItems(i).Lbl.BringToFront()
                            ' The handler is attached before any value is loaded, so filling the
                            ' box also runs TextChanged and stores the box's text as the item's
                            ' value. Write-back converts it with CSng, CShort or CInt.
                            AddHandler CType(mItems(i).Container, TextBox).TextChanged, New EventHandler(AddressOf TextBoxChanged)
                        Case "bitmask16", "bitmask32"
                            mItems(i).Container = New VisualBitmask
                            With CType(mItems(i).Container, VisualBitmask)
                                Dim ChildX As XmlNodeList = ixmlChildNodes(i).ChildNodes
                                ' Sized for all child nodes and filled by child position; children
                                ' other than bit are left as default entries.
                                Dim BitArr(ChildX.Count - 1) As VisualBitmask.Bit
                                For p As Integer = 0 To ChildX.Count - 1
                                    Select Case ChildX(p).Name
                                        Case "bit"
                                            BitArr(p).ReadStruct(ChildX(p).Attributes)
                                    End Select
                                Next
                                .Elements = BitArr
                                ' Takes the bit width from the type name: "bitmask16" gives "16"
                                ' and "bitmask32" gives "32".
                                .ByteSize = mItems(i).Type.Substring(7, 2)
                                .BitmaskName = mItems(i).Name
                                .Location = New Point(8, mCurrent)
                                .Tag = i
                                .InitialCall("No Description Avaliable.")
                                Me.Height = Me.Height + .Height + 8
                                mCurrent += .Height + 8
                                .BringToFront()
                                AddHandler CType(mItems(i).Container, VisualBitmask).BitChanged, AddressOf BitChanged
                            End With
                            pnlMain.Controls.Add(CType(mItems(i).Container, VisualBitmask))
                        Case "enum16", "enum32"
                            mItems(i).Container = New VisualEnumerator
                            With CType(mItems(i).Container, VisualEnumerator)

                                Dim SubChild As XmlNodeList = ixmlChildNodes(i).ChildNodes
                                ' Cleared so that options from an earlier enum in this block are
                                ' not carried over.
                                mOptions = Nothing
                                For p As Integer = 0 To SubChild.Count - 1
                                    Select Case SubChild(p).Name
                                        Case "option"
                                            If mOptions Is Nothing Then
                                                ReDim mOptions(0)
                                            Else
                                                ' Every child of an enum must be an option element,
                                                ' because the array grows by one per option but is
                                                ' filled by child position.
                                                ReDim Preserve mOptions(mOptions.Length)
                                            End If
                                            mOptions(p).ReadStruct(SubChild(p).Attributes)
                                    End Select
                                Next

                                .InitialCall(mOptions, mItems(i).Name, mItems(i).Description)

                                .Location = New Point(8, mCurrent)
                                .Tag = i
                                .BringToFront()
                                AddHandler CType(mItems(i).Container, VisualEnumerator).SelectionChanged, AddressOf SelectionChanged
                                mCurrent += 32
                                Me.Height = Me.Height + 32
                                pnlMain.Controls.Add(CType(mItems(i).Container, VisualEnumerator))
                            End With
                        Case "dependency"
                            mItems(i).Container = New VisualReference
                            With CType(mItems(i).Container, VisualReference)
                                .Type = VisualReference.Format.TagReference
                                .InitialCall(mItems(i).Name, ipCurrentMap, mItems(i).Description, mItems(i).Class)
                                .Tag = i
                                .Location = New Point(8, mCurrent)
                                .BringToFront()
                                AddHandler CType(mItems(i).Container, VisualReference).NewReference, AddressOf NewReferenceEventHandler
                                mCurrent += 32
                                Me.Height = Me.Height + 32
                                pnlMain.Controls.Add(CType(mItems(i).Container, VisualReference))
                            End With
                        Case "stringref"
                            mItems(i).Container = New VisualReference
                            With CType(mItems(i).Container, VisualReference)
                                .Type = VisualReference.Format.StringReference
                                .InitialCall(mItems(i).Name, ipCurrentMap, mItems(i).Description, "")
                                .Tag = i
                                .Location = New Point(8, mCurrent)
                                .BringToFront()
                                AddHandler CType(mItems(i).Container, VisualReference).NewReference, AddressOf NewReferenceEventHandler
                                mCurrent += 32
                                Me.Height = Me.Height + 32
                                pnlMain.Controls.Add(CType(mItems(i).Container, VisualReference))
                            End With
                    End Select
            End Select
        Next
        ReadStruct()
        ' The root has only one block. Its items sit at MetaOffset plus their own offset and
        ' replace what ReadStruct built.
        If mFirst Then
            Dim BR As New BinaryReader(New FileStream(ipCurrentMap.MapFile, FileMode.Open))
            ReDim mBlocks(0)
            ReDim mBlocks(0).Items(mItems.Length - 1)
            For i As Integer = 0 To mItems.Length - 1
                BR.BaseStream.Seek(ipCurrentMap.Tags(ipCurrentTagType).MetaOffset + mItems(i).Location, IO.SeekOrigin.Begin)

                mBlocks(0).Items(i).Location = BR.BaseStream.Position
                mBlocks(0).Items(i).Type = mItems(i).Type
                mBlocks(0).Items(i).Name = mItems(i).Name
                mBlocks(0).Items(i).Size = mItems(i).Size
                mBlocks(0).Items(i).Description = mItems(i).Description
                Select Case mItems(i).Type
                    Case "float", "real"
                        mBlocks(0).Items(i).Value = BR.ReadSingle()
                        mItems(i).Container.Text = mBlocks(0).Items(i).Value
                    Case "short"
                        mBlocks(0).Items(i).Value = BR.ReadInt16()
                        mItems(i).Container.Text = mBlocks(0).Items(i).Value
                    Case "integer"
                        mBlocks(0).Items(i).Value = BR.ReadInt32()
                        mItems(i).Container.Text = mBlocks(0).Items(i).Value
                    Case "string32"
                        mBlocks(0).Items(i).Value = BR.ReadChars(32)
                        mItems(i).Container.Text = mBlocks(0).Items(i).Value
                    Case "stringref"
                        Dim StringIndex As Short = IntSplit(BR.ReadInt32, 2)
                        mBlocks(0).Items(i).Value = StringIndex
                        CType(mItems(i).Container, VisualReference).Value = mBlocks(0).Items(i).Value
                    Case "bitmask16"
                        mBlocks(0).Items(i).Value = BR.ReadInt16()
                        CType(mItems(i).Container, VisualBitmask).Value = mBlocks(0).Items(i).Value
                    Case "bitmask32"
                        mBlocks(0).Items(i).Value = BR.ReadInt32()
                        CType(mItems(i).Container, VisualBitmask).Value = mBlocks(0).Items(i).Value
                    Case "enum16"
                        mBlocks(0).Items(i).Value = BR.ReadInt16()
                        CType(mItems(i).Container, VisualEnumerator).Value = mBlocks(0).Items(i).Value
                    Case "enum32"
                        mBlocks(0).Items(i).Value = BR.ReadInt32()
                        CType(mItems(i).Container, VisualEnumerator).Value = mBlocks(0).Items(i).Value
                    Case "dependency"
                        ' A dependency's value is the second 32-bit word of the field. The first
                        ' four bytes are skipped here and are also left untouched on write.
                        BR.BaseStream.Seek(4, SeekOrigin.Current)
                        mBlocks(0).Items(i).Value = BR.ReadInt32()
                        CType(mItems(i).Container, VisualReference).Value = mBlocks(0).Items(i).Value
                End Select
            Next
            BR.Close()
            BR = Nothing
        Else
            ' With no repeats the combo stays empty, so no index is selected and the panel is
            ' disabled.
            If iFirstStruct.Count = 0 Then
                pnlMain.Enabled = False
            Else
                pnlMain.Enabled = True
                ' Selecting index 0 raises SelectedIndexChanged, which shows block 0 and reloads
                ' the child structs.
                cmbBlock.SelectedIndex = 0
            End If
        End If
    End Sub

    Public Sub ReadStruct(Optional ByVal ReRead As Boolean = False)   'This Sub reads the data in this structure.
        ' Each read opens its own stream on the map and closes it before returning; the file must
        ' already exist.
        Dim BR As New BinaryReader(New FileStream(ipCurrentMap.MapFile, FileMode.Open))
        If ReRead Then                                             'This bool value is used when the block is changed.
            mBlocks = Nothing
            ' Re-reads the count and pointer from the header inside the parent's selected block:
            ' parent offset plus block index times parent size plus the header location.
            BR.BaseStream.Seek(ipParentOffset + (ipParentBlock * ipParentSize + iFirstStruct.Location), SeekOrigin.Begin)


            iFirstStruct.Count = CheckedCount(BR.ReadInt32, BR.BaseStream.Length)
            iFirstStruct.Offset = BR.ReadInt32 - mMagic
            ipNumber = iFirstStruct.Count
        End If
        ' This gives ipNumber + 1 entries. The last has no Items and is never read or written,
        ' because the loops stop at ipNumber - 1.
        ReDim mBlocks(ipNumber) ' Redimension the size of the block array to the size of the value.
        For i As Integer = 0 To ipNumber - 1 ' Loop through each block.
            ' Each block gets as many entries as mItems (one per XML child plus one), so item j
            ' lines up with mItems(j).
            ReDim mBlocks(i).Items(ixmlChildNodes.Count)    'For each block, loop through all items. Size is equal to the total # of items in the XML struct.
        Next

        For i As Integer = 0 To ipNumber - 1                       'The first loop is for each of the blocks.
            For j As Integer = 0 To mItems.Length - 1                 'The second loop is for each of the items.
                ' For sbsp tags the corrected pointer is relative to MetaOffset, so it is added
                ' back; for other tags it is already a map position. With Offset 0x2000, size
                ' 0x20, repeat 3 and item offset 0x8, this gives 0x2068.
                BR.BaseStream.Seek(iFirstStruct.Offset + (i * ipBlockSize) + mItems(j).Location + CInt(IIf(ipCurrentMap.Tags(ipCurrentTagType).TagType = "sbsp", ipCurrentMap.Tags(ipCurrentTagType).MetaOffset, 0)), SeekOrigin.Begin)

                mBlocks(i).Items(j).Type = mItems(j).Type
                ' This must stay the same sum as the seek above, because WriteValues writes back
                ' to exactly this position.
                mBlocks(i).Items(j).Location = CInt(iFirstStruct.Offset + (i * ipBlockSize) + mItems(j).Location + CInt(IIf(ipCurrentMap.Tags(ipCurrentTagType).TagType = "sbsp", ipCurrentMap.Tags(ipCurrentTagType).MetaOffset, 0)))
                mBlocks(i).Items(j).Name = mItems(j).Name
                mBlocks(i).Items(j).Description = mItems(j).Description
                mBlocks(i).Items(j).Size = mItems(j).Size

                Select Case mItems(j).Type
                    Case "float", "real"
                        mBlocks(i).Items(j).Value = BR.ReadSingle()
                    ' blockindex, id and list types are read here but get no control and are not
                    ' written back.
                    Case "short", "blockindex", "id16", "list16", "enum16", "bitmask16"
                        mBlocks(i).Items(j).Value = BR.ReadInt16()
                    Case "integer", "id32", "list32", "enum32", "bitmask32"
                        mBlocks(i).Items(j).Value = BR.ReadInt32()
                    Case "string32"
                        mBlocks(i).Items(j).Value = BR.ReadChars(32)
                    Case "dependency"
                        BR.BaseStream.Seek(4, SeekOrigin.Current)
                        mBlocks(i).Items(j).Value = BR.ReadInt32()
                    Case "stringref"
                        Dim StringIndex As Short = IntSplit(BR.ReadInt32, 2)
                        mBlocks(i).Items(j).Value = StringIndex
                End Select
            Next
        Next
        BR.Close()
        BR = Nothing
    End Sub

    ''' <summary>
    ''' Block must be below ipNumber. Setting the text boxes runs TextChanged, which stores the text
    ''' in the block named by cmbBlock.Text.
    ''' </summary>
    Public Sub ShowValues(ByVal Block As Integer)
        For i As Integer = 0 To mItems.Length - 1
            Select Case mItems(i).Type
                Case "integer", "float", "real", "short", "string32"
                    mItems(i).Container.Text = mBlocks(Block).Items(i).Value
                Case "bitmask16", "bitmask32"
                    CType(mItems(i).Container, VisualBitmask).Value = mBlocks(Block).Items(i).Value
                Case "enum16", "enum32"
                    CType(mItems(i).Container, VisualEnumerator).Value = mBlocks(Block).Items(i).Value
                Case "dependency", "stringref"
                    CType(mItems(i).Container, VisualReference).Value = mBlocks(Block).Items(i).Value
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Writes every repeat, not only the one shown, at the positions recorded by ReadStruct.
    ''' </summary>
    Public Sub WriteValues(ByRef BW As BinaryWriter)
        For j As Integer = 0 To ipNumber - 1
            For i As Integer = 0 To mBlocks(j).Items.Length - 1
                BW.BaseStream.Seek(mBlocks(j).Items(i).Location, System.IO.SeekOrigin.Begin)
                Select Case mBlocks(j).Items(i).Type
                    Case "float", "real"
                        BW.Write(CSng(mBlocks(j).Items(i).Value))
                    Case "short", "bitmask16", "enum16"
                        BW.Write(CShort(mBlocks(j).Items(i).Value))
                    Case "integer", "bitmask32", "enum32"
                        BW.Write(CInt(mBlocks(j).Items(i).Value))
                    Case "string32"
                        Dim TmpStr As String = CStr(mBlocks(j).Items(i).Value)
                        For n As Integer = 0 To Math.Min(TmpStr.Length, 32) - 1
                            ' At most 32 characters go through the writer's encoding, followed by
                            ' one zero byte when there are fewer.
                            BW.Write(TmpStr(n))
                        Next
                        If TmpStr.Length < 32 Then BW.Write(CByte(0)) ' Null the string, this may be irrelevant.
                    Case "dependency"
                        Try
                            BW.BaseStream.Seek(4, SeekOrigin.Current)
                            BW.Write(CInt(mBlocks(j).Items(i).Value))
                        Catch Ex As Exception
                            ' Reached when the value does not convert to an integer. The seek has
                            ' already happened, so the value word is filled with FF bytes.
                            For n As Int16 = 0 To 3
                                BW.Write(CByte(&HFF))
                            Next
                        End Try
                    Case "stringref"
                        Try
                            BW.Write(CShort(mBlocks(j).Items(i).Value))
                            BW.Write(CShort(Len(ipCurrentMap.Scripts(CInt(mBlocks(j).Items(i).Value)))) << 8)
                        Catch ex As Exception
                            BW.Write(CShort(ipCurrentMap.Scripts(1).Length) << 8)
                            BW.Write(CShort(1))
                        End Try
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' The root writes its single block, and a nested reflexive writes all its repeats. Child
    ''' structs are written after their parent, in XML order.
    ''' </summary>
    Public Sub Save(ByRef BW As BinaryWriter)
        If mFirst Then

            For i As Integer = 0 To mItems.Length - 1
                BW.BaseStream.Seek(mBlocks(0).Items(i).Location, System.IO.SeekOrigin.Begin)
                Select Case mBlocks(0).Items(i).Type
                    Case "float", "real"
                        BW.Write(CSng(mBlocks(0).Items(i).Value))
                    Case "short", "bitmask16", "enum16"
                        BW.Write(CShort(mBlocks(0).Items(i).Value))
                    Case "integer", "bitmask32", "enum32"
                        BW.Write(CInt(mBlocks(0).Items(i).Value))
                    Case "string32"

                        Dim TmpStr As String = CStr(mBlocks(0).Items(i).Value)
                        For n As Integer = 0 To Math.Min(TmpStr.Length, 32) - 1
                            BW.Write(TmpStr(n))
                        Next
                        If TmpStr.Length < 32 Then BW.Write(CByte(0)) ' Null the string, this may be irrelevant.
                    Case "dependency"
                        Try
                            BW.BaseStream.Seek(4, SeekOrigin.Current)
                            BW.Write(CInt(mBlocks(0).Items(i).Value))
                        Catch Ex As Exception
                            For n As Int16 = 0 To 3
                                BW.Write(CByte(&HFF))
                            Next
                        End Try
                    Case "stringref"
                        Try
                            BW.Write(CShort(mBlocks(0).Items(i).Value))
                            BW.Write(CShort(Len(ipCurrentMap.Scripts(CInt(mBlocks(0).Items(i).Value)))) << 8)
                        Catch ex As Exception
                            BW.Write(CShort(ipCurrentMap.Scripts(1).Length) << 8)
                            BW.Write(CShort(1))
                        End Try
                End Select
            Next
        Else
            WriteValues(BW)
        End If
        For i As Integer = 0 To mItems.Length - 1
            If mItems(i).Type = "struct" Then
                Dim Child As VisualReflexive = mItems(i).Container
                Child.Save(BW)
            End If
        Next

    End Sub

    Public Sub ParentBlockChanged(ByVal iParentBlock As Integer)
        ' Edits live only in mBlocks until saved. Children re-read the map in InitialCall, so
        ' writing first keeps edits from being replaced by the file contents.
        Using BW As New BinaryWriter(New FileStream(ipCurrentMap.MapFile, FileMode.Open))
            Save(BW)
        End Using
        ' Kept for ReadStruct(True), which re-reads the header at this block's position.
        ipParentBlock = iParentBlock 'Makes global so as to avoid passing it everywhere.
        For i As Integer = 0 To mItems.Length - 1
            If mItems(i).Type = "struct" Then
                Dim Child As VisualReflexive = mItems(i).Container
                With Child
                    ' Only touched when the child has repeats, because its list is empty
                    ' otherwise.
                    If .pnlMain.Enabled Then .cmbBlock.SelectedIndex = 0
                    .InitialCall(ipCurrentMap, ipCurrentTagType, ixmlChildNodes.Item(i), ipBlockSize, mMagic, CInt(iFirstStruct.Offset - CInt(IIf(Not ipCurrentMap.Tags(ipCurrentTagType).TagType = "sbsp", ipCurrentMap.Tags(ipCurrentTagType).MetaOffset, 0))) + CInt(IIf(cmbBlock.Text = "", 0, cmbBlock.Text)) * ipBlockSize)
                    If .pnlMain.Enabled Then .cmbBlock.SelectedIndex = 0
                    If .pnlMain.Enabled Then .ShowValues(0)
                End With
            End If
        Next
    End Sub

    Private Sub btnView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnView.Click
        Dim hexa As New VisualHexBox
        Dim BR As New BinaryReader(New FileStream(ipCurrentMap.MapFile, FileMode.Open))
        ' "Main" stands for the root block, the tag's own metadata, which has no repeats. Repeats
        ' sit where ReadStruct reads them, so sbsp adds MetaOffset back.
        If cmbBlock.Text = "Main" Then
            BR.BaseStream.Seek(ipCurrentMap.Tags(ipCurrentTagType).MetaOffset, SeekOrigin.Begin)
        Else
            BR.BaseStream.Seek(iFirstStruct.Offset + (CInt(cmbBlock.Text) * ipBlockSize) + CInt(IIf(ipCurrentMap.Tags(ipCurrentTagType).TagType = "sbsp", ipCurrentMap.Tags(ipCurrentTagType).MetaOffset, 0)), SeekOrigin.Begin)
        End If
        hexa.rtbHex.Text = ""
        For i As Integer = 1 To ipBlockSize / 4
            ' Hex drops leading zeros and the word was read little-endian, so the padding and pair
            ' swap show the bytes in file order. Bytes 01 02 03 04 read as &H04030201 and print as
            ' "01020304".
            hexa.rtbHex.Text &= (Endian(PadHex(Hex(BR.ReadInt32))) & " ")
        Next
        BR.Close()
        BR = Nothing
        hexa.ShowDialog()
        hexa = Nothing
    End Sub

    Private Sub BitChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim iControl As VisualBitmask = sender
        If mFirst Then
            ' Tag holds the item's index, set when the control was built.
            mBlocks(0).Items(CType(iControl.Tag, Integer)).Value = iControl.Value
        Else
            ' Edits go only into mBlocks and reach the map on Save.
            mBlocks(cmbBlock.Text).Items(CInt(iControl.Tag)).Value = iControl.Value
        End If
    End Sub
    Private Sub TextBoxChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim iControl As TextBox = sender
        If mFirst Then
            mBlocks(0).Items(CType(iControl.Tag, Integer)).Value = iControl.Text
        Else
            mBlocks(cmbBlock.Text).Items(CInt(iControl.Tag)).Value = iControl.Text
        End If
    End Sub
    Private Sub SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim iControl As VisualEnumerator = sender
        If mFirst Then
            mBlocks(0).Items(CType(iControl.Tag, Integer)).Value = iControl.Value
        Else
            mBlocks(cmbBlock.Text).Items(CInt(iControl.Tag)).Value = iControl.Value
        End If
    End Sub
    Private Sub NewReferenceEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim iControl As VisualReference = sender
        If mFirst Then
            mBlocks(0).Items(CType(iControl.Tag, Integer)).Value = iControl.Value
        Else
            mBlocks(cmbBlock.Text).Items(CInt(iControl.Tag)).Value = iControl.Value
        End If
    End Sub
    Private Sub cmbBlock_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBlock.SelectedIndexChanged
        ' Only nested reflexives respond, since a list starting with "Main" belongs to the root.
        ' The combo text is the repeat index and converts implicitly to an Integer.
        If Not CStr(cmbBlock.Items(0)) = "Main" Then            'If it is something else loaded from a struct, then...
            ShowValues(cmbBlock.Text)      'Shows values for the current block.
            ' This first saves every repeat of this reflexive and its children, then reloads the
            ' child structs for the repeat now shown.
            ParentBlockChanged(cmbBlock.Text) 'To any children structs, say such.
        End If
    End Sub
    Public Function Endian(ByVal Str As String) As String
        For i As Integer = 1 To Str.Length - 1 Step 2
            ' Reverses the order of two-character pairs, so "12345678" becomes "78563412". The
            ' length must be even, because an odd first character is dropped. An empty string
            ' gives Nothing.
            Endian &= Str(Str.Length - i - 1) : Endian &= Str(Str.Length - i)
        Next
    End Function
    Private Function CheckedCount(ByVal Count As Integer, ByVal StreamLength As Long) As Integer
        ' Rejects a negative count, or one whose blocks could not fit in the file. With 64-byte
        ' blocks, a count of 1000 needs 64000 bytes and is refused for a 50000-byte map. A size of
        ' zero is treated as one byte per block.
        If Count < 0 OrElse CLng(Count) * Math.Max(ipBlockSize, 1) > StreamLength Then Return 0
        Return Count
    End Function
    Public Function PadHex(ByVal Str As String, Optional ByVal Length As Integer = 8) As String
        For i As Integer = 1 To Length - Str.Length
            ' Left-pads with zeros to Length characters, so "1A" becomes "0000001A". Longer
            ' strings are returned unchanged.
            Str = 0 & Str
        Next
        Return Str
    End Function

End Class
