' Reads a map file's header and tag index into HaloMapStruct and turns the pointers stored in the
' file into plain file offsets by subtracting MapMagic. It also builds a TreeView that groups the
' tags by their four-character type. Load is the entry point. It checks the signature and picks
' Halo1 or Halo2 from the version number, then reads that format's index and closes its reader.
' After that it calls helpers that reopen MapFile to read BSP entries and, for Halo2, script
' strings. LoadMapArrays then copies raw header, index and metadata bytes, so it needs Load's
' offsets and sizes first. Load reports failures with a message box and clears MapFile, while the
' helpers throw exceptions.
Imports System.IO
Imports System.Windows.Forms

Public Class Functions

    ''' <summary>
    ''' Holds one loaded map: header values, the tag table, BSP entries and script strings. Load
    ''' fills it, and every later method reads these fields instead of the file header.
    ''' </summary>
    Public Structure HaloMapStruct
        Public Const Pi As Single = 3.141593

        Public Format As HaloFormat
        Public MapTypeNum As Integer
        Public MapType As String
        Public MapName As String
        Public MetadataLength As Integer
        ''' <summary>
        ''' IndexAndPaddingShitLength, MetadataLength and AllExceptRawLength are read only in the
        ''' Halo2 branch and are used only to compute MapMagic there.
        ''' </summary>
        Public AllExceptRawLength As Integer
        Public IndexAndPaddingShitLength As Integer
        Public MapLength As Long
        Public MapVersionNum As Short
        Public MapVersion As String
        ''' <summary>
        ''' In Halo2 this is the index's first Int32 less PointerToIndex and IndexLen; in Halo1 it
        ''' is that Int32 as read.
        ''' </summary>
        Public PrimaryMagic As Long
        Public TagCount As Integer
        Public PointerToIndex As Long
        Public MapFile As String
        Public MapDir As String
        Public BuildVersion As String
        Public FirstIdent As Long
        Public TrueCombinedSize As Integer
        Public ScenarioIdent As Long
        Public SecondaryMagic As Long
        ''' <summary>
        ''' Subtracted from pointers stored in the file to get file offsets, for tag metadata, Halo1
        ''' filenames and BSP table locations.
        ''' </summary>
        Public MapMagic As Long
        Public StringOffset As Integer
        ''' <summary>
        ''' Set only in the Halo2 branch, as the file position of the first 16-byte tag entry after
        ''' the tag-type table.
        ''' </summary>
        Public TagsStart As Integer
        Public IndexLen As Integer
        Public TagTypeCount As Integer
        ''' <summary>
        ''' Rebuilt from scratch by LoadTreeviewHalo1 or LoadTreeviewHalo2. Each root node's Tag is
        ''' a type code, and each child's Tag is an index into Tags.
        ''' </summary>
        Public Tree As TreeView
        Public MetaStart As Long
        Public Hash As Integer
        Public Checksum As Integer
        Public EndOfFile As Integer
        Public EndOfStrings As Integer
        Public ScriptRefCount As Integer
        Public ScriptRefOffset As Long
        Public ScriptIndexOffset As Long
        Public Scripts() As String
        Public ScriptOffsets() As Long
        Public Title As String
        Public Tags() As TagInfoStruct
        Public Bsp() As BspInformation
        Public Index() As Byte
        Public MapHeader() As Byte
        Public IndexHeader() As Byte
        Public StringTable() As Byte
        Public Compression As Boolean
        Public BspCount As Integer
        Public BspOffset As Integer
        Public IndicesStart As Reflexive
        Public VerticesStart As Reflexive

#Region " Enumerations of other shit "

        Enum HaloFormat
            Halo1 = 1
            Halo2 = 2
            Trial = 3
        End Enum

#End Region

#Region " Public Namespace Functions "

        ''' <summary>
        ''' Distinct tag types in the order first seen. The last slot is always left empty for the
        ''' next AddTag to fill.
        ''' </summary>
        Public ExistingTags() As String


        ''' <summary>
        ''' Each failed check closes the reader and stream, shows a message and sets MapFile to "",
        ''' so a later call needs the path set again. The compressed and unknown-format exits keep
        ''' MapFile.
        ''' </summary>
        Sub Load()
            ' Reset to a single empty slot so AddTag starts a fresh list for this file.
            ReDim ExistingTags(0)
            ' FileStream(path, FileMode.Open) opens for read/write and shares only reading.
            ' Because of this, the helpers that open the file again can run only after this stream
            ' is closed.
            Dim stream As New System.IO.FileStream(MapFile, System.IO.FileMode.Open)
            Dim BR As New System.IO.BinaryReader(stream)
            TrueCombinedSize = 0
            MapName = ""
            MapLength = BR.BaseStream.Length
            If MapLength = 0 Then BR.Close() : stream.Close() : MsgBox("File is empty.") : MapFile = "" : Exit Sub
            BR.BaseStream.Seek(0, SeekOrigin.Begin)
            ' Reads the first four bytes as characters. They are stored in reverse, so the bytes
            ' "daeh" pass the check below and anything else is rejected.
            Dim strHead As Object = Chr(BR.ReadByte) + Chr(BR.ReadByte) + Chr(BR.ReadByte) + Chr(BR.ReadByte)
            If StrReverse(strHead) = "head" Then

            Else
                BR.Close()
                stream.Close()
                MsgBox("Invalid map.")
                MapFile = ""
                Exit Sub
            End If
            BR.BaseStream.Seek(4, SeekOrigin.Begin)
            MapVersionNum = BR.ReadInt16

            ' Sets the index header length and format from the version number. Any other number
            ' leaves Format, IndexLen and MapVersion as they were; on a new structure Format is 0,
            ' which falls to Case Else.
            If MapVersionNum = 5 Then
                MapVersion = "Halo Xbox"
                IndexLen = 36
                Format = HaloFormat.Halo1
            ElseIf MapVersionNum = 7 Then
                MapVersion = "Halo PC"
                IndexLen = 40
                Format = HaloFormat.Halo1
            ElseIf MapVersionNum = 609 Then
                MapVersion = "Halo CE"
                IndexLen = 40
                Format = HaloFormat.Halo1
            ElseIf MapVersionNum = 8 Then
                MapVersion = "Halo 2 (Xbox)"
                IndexLen = 32
                Format = HaloFormat.Halo2
            End If

            ' The length the header records. The Halo1 branch compares it with the real file
            ' length, and GetMetaSize uses it as the end of the last tag.
            BR.BaseStream.Seek(8, SeekOrigin.Begin)
            EndOfFile = BR.ReadInt32

            BR.BaseStream.Seek(&H10, SeekOrigin.Begin)
            PointerToIndex = BR.ReadInt32
            Select Case Format
                Case HaloFormat.Halo2
                    ' These three Int32s follow PointerToIndex directly at offsets &H14, &H18 and
                    ' &H1C, so no seek is needed.
                    IndexAndPaddingShitLength = BR.ReadInt32
                    MetadataLength = BR.ReadInt32
                    AllExceptRawLength = BR.ReadInt32
                    BR.BaseStream.Seek(&H198, SeekOrigin.Begin)
                    Dim TempChar As Char
                    ' Builds the name one character at a time until a null character, which is
                    ' Nothing for a Char.
                    Do
                        TempChar = BR.ReadChar
                        If TempChar = Nothing Then Exit Do Else MapName = MapName & TempChar
                    Loop
                    BR.BaseStream.Seek(&H140, SeekOrigin.Begin)
                    ' A byte other than 0, 1 or 2 leaves MapType unchanged.
                    MapTypeNum = BR.ReadByte
                    If MapTypeNum = 0 Then MapType = "Campaign"
                    If MapTypeNum = 1 Then MapType = "Multiplayer"
                    If MapTypeNum = 2 Then MapType = "User Interface"
                    BR.BaseStream.Seek(&H2C4, SeekOrigin.Begin)
                    StringOffset = BR.ReadInt32
                    BR.BaseStream.Seek(&H2CC, SeekOrigin.Begin)
                    EndOfStrings = BR.ReadInt32
                    Hash = BR.ReadInt32

                    ' Reads the index header as seven Int32s, skipping one unused value before
                    ' TagCount. The seven span 28 bytes within the 32-byte Halo2 IndexLen.
                    BR.BaseStream.Seek(PointerToIndex, SeekOrigin.Begin)
                    PrimaryMagic = BR.ReadInt32 - PointerToIndex - IndexLen
                    TagTypeCount = BR.ReadInt32
                    SecondaryMagic = BR.ReadInt32
                    ' MetaStart is stored here but not used by the other methods shown.
                    MetaStart = PrimaryMagic - SecondaryMagic
                    ScenarioIdent = BR.ReadInt32
                    FirstIdent = BR.ReadInt32
                    BR.BaseStream.Seek(4, SeekOrigin.Current)

                    TagCount = BR.ReadInt32
                    ' The type table (12 bytes per type) and tag table (16 bytes per tag) must fit
                    ' in the file. For example, PointerToIndex 2048, IndexLen 32, 10 types and 100
                    ' tags need 2048+32+120+1600 = 3800 bytes. CLng keeps the products from
                    ' overflowing Int32.
                    If TagTypeCount < 0 OrElse TagCount < 0 OrElse PointerToIndex + IndexLen + CLng(TagTypeCount) * 12 + CLng(TagCount) * 16 > MapLength Then
                        BR.Close()
                        stream.Close()
                        MsgBox("Invalid map.")
                        MapFile = ""
                        Exit Sub
                    End If
                    ' A TagCount of 0 gives an empty array, and the loops below then do nothing.
                    ReDim Tags(TagCount - 1)
                    ' Skips past the index header and the type table: with the numbers above,
                    ' 2048+32+120 = 2200.
                    TagsStart = PointerToIndex + IndexLen + (TagTypeCount * 12)
                    For TagIndex = 0 To TagCount - 1
                        GetTagInfo(TagIndex, BR)
                    Next

                    Dim NameChar As Char
                    Dim NameEnded As Boolean
                    ' Tag names sit back to back in the string table in tag order. FilenameOffset
                    ' records where each name starts.
                    BR.BaseStream.Seek(StringOffset, SeekOrigin.Begin)
                    For i = 0 To TagCount - 1
                        NameChar = "1"
                        NameEnded = False
                        Tags(i).FilenameOffset = BR.BaseStream.Position
                        ' After the first null, further nulls are consumed. The first non-null
                        ' character ends the name and is pushed back with Seek(-1), so runs of
                        ' padding between names are skipped.
                        Do
                            NameChar = BR.ReadChar
                            If NameChar = Nothing Then NameEnded = True
                            If NameEnded = True And NameChar <> Nothing Then BR.BaseStream.Seek(-1, SeekOrigin.Current) : Exit Do
                            If NameChar <> Nothing Then Tags(i).Filename += NameChar
                        Loop
                    Next

                    ' Only types and filenames are used here, so building the tree before the
                    ' offsets are adjusted does not change it.
                    LoadTreeviewHalo2()

                    ' For example, PrimaryMagic 3968, AllExceptRawLength 50000, MetadataLength
                    ' 40000 and IndexAndPaddingShitLength 6000 give MapMagic 3968+4000 = 7968. A
                    ' stored offset of 20000 then becomes 12032.
                    MapMagic = PrimaryMagic + (AllExceptRawLength - MetadataLength - IndexAndPaddingShitLength)
                    For i = 0 To TagCount - 1
                        Tags(i).MetaOffset = Tags(i).MetaOffset - MapMagic
                        AddTag(Tags(i).TagType)
                    Next


                    ' Closed before the helpers below, because each of them opens MapFile again.
                    BR.Close()
                    BR = Nothing
                    stream.Close()
                    stream = Nothing

                    ' Must run after MetaOffset has been converted above, since it seeks into the
                    ' scenario tag's metadata. It also overwrites the offsets and sizes of tags
                    ' found in the BSP table.
                    LoadHalo2BspInfo()
                    DefineTitle()
                    LoadScriptRefs()

                Case HaloFormat.Halo1
                    ' A header length larger than the real file marks compression. For example,
                    ' EndOfFile 5000000 against a 2000000-byte file sets Compression.
                    If MapLength < EndOfFile Then Compression = True Else Compression = False
                    If Compression = False Then
                        BR.BaseStream.Seek(&H60, SeekOrigin.Begin)
                        MapTypeNum = BR.ReadByte
                        If MapTypeNum = 0 Then MapType = "Campaign"
                        If MapTypeNum = 1 Then MapType = "Multiplayer"
                        If MapTypeNum = 2 Then MapType = "User Interface"
                        BR.BaseStream.Seek(&H20, SeekOrigin.Begin)
                        Dim TempChar As Char
                        Do
                            TempChar = BR.ReadChar
                            If TempChar = Nothing Then Exit Do Else MapName = MapName & TempChar
                        Loop
                        DefineTitle()

                        ' Halo1 keeps TagCount at index+12, while PrimaryMagic is the first Int32
                        ' at PointerToIndex.
                        BR.BaseStream.Seek(PointerToIndex + 12, SeekOrigin.Begin)
                        TagCount = BR.ReadInt32
                        ' Each Halo1 tag entry is 32 bytes, so the header plus TagCount entries
                        ' must fit within the file.
                        If TagCount < 0 OrElse PointerToIndex + IndexLen + CLng(TagCount) * 32 > MapLength Then
                            BR.Close()
                            stream.Close()
                            MsgBox("Invalid map.")
                            MapFile = ""
                            Exit Sub
                        End If
                        ' The upper bound is TagCount; the loops below fill and read only indices
                        ' 0 to TagCount-1.
                        ReDim Tags(TagCount)

                        BR.BaseStream.Seek(PointerToIndex, SeekOrigin.Begin)
                        PrimaryMagic = BR.ReadInt32
                        ' For example, PrimaryMagic 51040, IndexLen 40 and PointerToIndex 1000
                        ' give MapMagic 50000, so a stored pointer of 52000 becomes file offset
                        ' 2000.
                        MapMagic = PrimaryMagic - IndexLen - PointerToIndex

                        'Get Metadata locations
                        BR.BaseStream.Seek(PointerToIndex + &H10, SeekOrigin.Begin)
                        VerticesStart.Count = BR.ReadInt32
                        VerticesStart.Offset = BR.ReadInt32 - MapMagic
                        IndicesStart.Count = BR.ReadInt32
                        IndicesStart.Offset = BR.ReadInt32 - MapMagic
                        ' For any version other than 5, adding MapMagic back cancels the
                        ' subtraction above, so these two offsets stay as read.
                        If MapVersionNum <> 5 Then IndicesStart.Offset = IndicesStart.Offset + MapMagic
                        If MapVersionNum <> 5 Then VerticesStart.Offset = VerticesStart.Offset + MapMagic

                        Dim NameByte As Byte = 1

                        'Read Tag Names

                        'Read the offsets
                        For TagIndex = 0 To TagCount - 1
                            ' The seek is repeated each time because reading the previous filename
                            ' moved the stream elsewhere.
                            BR.BaseStream.Seek(PointerToIndex + IndexLen + (32 * TagIndex), SeekOrigin.Begin)
                            ' Each type code is stored with its bytes reversed. For example, the
                            ' bytes r,n,c,s become "scnr".
                            Tags(TagIndex).TagType = StrReverse(Chr(BR.ReadByte) + Chr(BR.ReadByte) + Chr(BR.ReadByte) + Chr(BR.ReadByte))
                            Tags(TagIndex).TagTypeParent = StrReverse(Chr(BR.ReadByte) + Chr(BR.ReadByte) + Chr(BR.ReadByte) + Chr(BR.ReadByte))
                            Tags(TagIndex).TagTypeOverlord = StrReverse(Chr(BR.ReadByte) + Chr(BR.ReadByte) + Chr(BR.ReadByte) + Chr(BR.ReadByte))
                            Tags(TagIndex).Identifier = BR.ReadInt32
                            ' Entries hold pointers, not offsets, for the filename and metadata.
                            ' The last 8 bytes of each 32-byte entry are not read.
                            Tags(TagIndex).FilenameOffset = BR.ReadInt32 - MapMagic
                            Tags(TagIndex).MetaOffset = BR.ReadInt32 - MapMagic
                            BR.BaseStream.Seek(Tags(TagIndex).FilenameOffset, SeekOrigin.Begin)
                            NameByte = 1
                            Dim NewStr As String = ""
                            ' Reads single bytes up to a zero byte, so the terminator is not added
                            ' to the name.
                            While NameByte <> 0
                                NameByte = BR.ReadByte
                                If NameByte <> 0 Then NewStr = NewStr & Chr(NameByte)
                            End While
                            Tags(TagIndex).Filename = NewStr
                        Next

                        ' Runs in a separate pass because GetMetaSize looks at the offsets of
                        ' following tags, which must all be read first.
                        For mc As Integer = 0 To TagCount - 1
                            Tags(mc).MetaSize = GetMetaSize(mc)
                        Next

                        For i = 0 To TagCount - 1
                            AddTag(Tags(i).TagType)
                        Next


                        BR.Close()
                        BR = Nothing
                        stream.Close()
                        stream = Nothing

                        ' Runs after GetMetaSize so the sizes and offsets it reads from the BSP
                        ' table replace the computed ones for those tags. It opens its own stream,
                        ' so it must come after the close above.
                        LoadHalo1BspInfo()
                        LoadTreeviewHalo1()

                    Else
                        BR.Close()
                        stream.Close()
                        ' Unlike the invalid-map exits, this path keeps MapFile and reads no tags.
                        MsgBox("Map is compressed.")
                    End If
                Case Else
                    BR.Close()
                    BR = Nothing
                    stream.Close()
                    stream = Nothing
                    MsgBox("Map enumerator not of type Halo 1 or Halo 2.", MsgBoxStyle.Critical, "Not as Mean Looking Exception")
            End Select
        End Sub

        ''' <summary>
        ''' Copies raw byte blocks into the structure. It relies on the PointerToIndex, IndexLen,
        ''' TagCount, TagsStart and tag offsets and sizes that Load set, so Load must run first.
        ''' </summary>
        Sub LoadMapArrays()
            Dim BR As New System.IO.BinaryReader(New System.IO.FileStream(MapFile, System.IO.FileMode.Open))
            BR.BaseStream.Seek(0, SeekOrigin.Begin)
            ' ReadBytes returns fewer than 2048 bytes if the file is shorter.
            MapHeader = BR.ReadBytes(2048)

            BR.BaseStream.Seek(PointerToIndex, SeekOrigin.Begin)
            IndexHeader = BR.ReadBytes(IndexLen)
            If Format = Functions.HaloMapStruct.HaloFormat.Halo1 Then
                ' In Halo1 the tag entries follow the index header directly, so the stream is
                ' already in place after reading IndexHeader.
                Index = BR.ReadBytes(TagCount * 32)
            ElseIf Format = Functions.HaloMapStruct.HaloFormat.Halo2 Then
                ' In Halo2 the tag-type table lies between the header and the entries, so the read
                ' starts at TagsStart.
                BR.BaseStream.Seek(TagsStart, SeekOrigin.Begin)
                Index = BR.ReadBytes(TagCount * 16)
            End If
            For i = 0 To TagCount - 1
                ' Each tag's metadata range must lie inside the file, or nothing more is read and
                ' an InvalidDataException is thrown.
                If Tags(i).MetaSize < 0 OrElse Tags(i).MetaOffset < 0 OrElse Tags(i).MetaOffset + Tags(i).MetaSize > BR.BaseStream.Length Then
                    BR.Close()
                    Throw New InvalidDataException("Invalid map.")
                End If
                BR.BaseStream.Seek(Tags(i).MetaOffset, SeekOrigin.Begin)
                Tags(i).Metadata = BR.ReadBytes(Tags(i).MetaSize)
            Next
            BR.Close()

            BR = Nothing
        End Sub

#End Region

#Region " Private Namespace Functions "

        ''' <summary>
        ''' Maps the internal MapName to a display Title. Any name not listed gets "Unknown: "
        ''' followed by the name.
        ''' </summary>
        Private Sub DefineTitle()
            Select Case MapName
                Case "zanzibar" : Title = "Zanzibar"
                Case "waterworks" : Title = "Waterworks"
                Case "cyclotron" : Title = "Ivory Tower"
                Case "single_player_shared" : Title = "Office Space"
                Case "shared" : Title = "Shared"
                Case "lockout" : Title = "Lockout"
                Case "midship" : Title = "Midship"
                Case "foundation" : Title = "Foundation"
                Case "headlong" : Title = "Headlong"
                Case "ascension" : Title = "Ascension"
                ' This one name maps to a different title depending on Format. With any other
                ' Format, Title is left unchanged.
                Case "beavercreek"
                    Select Case Format
                        Case Functions.HaloMapStruct.HaloFormat.Halo1 : Title = "Battle Creek"
                        Case Functions.HaloMapStruct.HaloFormat.Halo2 : Title = "Beaver Creek"
                    End Select
                Case "burial_mounds" : Title = "Burial Mounds"
                Case "coagulation" : Title = "Coagulation"
                Case "colossus" : Title = "Colossus"
                Case "mainmenu" : Title = "User Interface"
                Case "00a_introduction" : Title = "The Heretic"
                Case "01a_tutorial" : Title = "The Armory"
                Case "01b_spacestation" : Title = "Cairo"
                Case "03a_oldmombasa" : Title = "Outskirts"
                Case "03b_newmombasa" : Title = "Metropolis"
                Case "04a_gasgiant" : Title = "The Arbiter"
                Case "04b_floodlab" : Title = "Oracle"
                Case "05a_deltaapproach" : Title = "Delta Halo"
                Case "05b_deltatowers" : Title = "Regret"
                Case "06a_sentinelwalls" : Title = "Sacred Icon"
                Case "06b_floodzone" : Title = "Quarantine Zone"
                Case "07a_highcharity" : Title = "Gravemind"
                Case "07b_forerunnership" : Title = "High Charity"
                Case "08a_deltacliffs" : Title = "Uprising"
                Case "08b_deltacontrol" : Title = "The Great Journey"
                Case "a10" : Title = "The Pillar of Autumn"
                Case "a30" : Title = "Halo"
                Case "a50" : Title = "The Truth and Reconciliation"
                Case "b30" : Title = "The Silent Cartographer"
                Case "b40" : Title = "Assault on the Control Room"
                Case "c10" : Title = "343 Guilty Spark"
                Case "c20" : Title = "The Library"
                Case "c40" : Title = "Two Betrayals"
                Case "d20" : Title = "Keyes"
                Case "d40" : Title = "The Maw"
                Case "bloodgulch" : Title = "Blood Gulch"
                Case "sidewinder" : Title = "Sidewinder"
                Case "carousel" : Title = "Derelict"
                Case "hangemhigh" : Title = "Hang 'em High"
                Case "chillout" : Title = "Chill Out!"
                Case "damnation" : Title = "Damnation"
                Case "icefields" : Title = "Icefields"
                Case "prisoner" : Title = "Prisoner"
                Case "putput" : Title = "Chiron TL34"
                Case "infinity" : Title = "Infinity"
                'Xbox Multiplayer
                Case "deathisland" : Title = "Death Island"
                Case "boardingaction" : Title = "Boarding Action"
                Case "wizard" : Title = "Wizard"
                Case "ratrace" : Title = "Rat Race"
                Case "gephyrophobia" : Title = "Gephyrophobia"
                Case "longest" : Title = "Longest"
                'Custom Edition Multiplayer
                Case "dangercanyon" : Title = "Danger Canyon"
                Case "timberland" : Title = "Timberland"
                'User Interface
                Case "ui" : Title = "User Interface"
                Case Else : Title = "Unknown: " & MapName
            End Select
        End Sub

        ''' <summary>
        ''' Called only from the Halo2 branch of Load, after the main reader is closed.
        ''' </summary>
        Private Sub LoadScriptRefs()
            Dim BR As New System.IO.BinaryReader(New System.IO.FileStream(MapFile, System.IO.FileMode.Open))
            ' Reads the string count at byte 356, skips one Int32, then reads the index offset and
            ' the string data offset.
            BR.BaseStream.Seek(356, SeekOrigin.Begin)
            ScriptRefCount = BR.ReadInt32
            BR.BaseStream.Seek(4, SeekOrigin.Current)
            ScriptIndexOffset = BR.ReadInt32
            ScriptRefOffset = BR.ReadInt32
            ' Each string needs at least one byte, so a count that would run past the end of the
            ' file is rejected.
            If ScriptRefCount < 0 OrElse ScriptRefOffset + CLng(ScriptRefCount) > BR.BaseStream.Length Then
                BR.Close()
                Throw New InvalidDataException("Invalid map.")
            End If
            ' Both arrays get upper bound ScriptRefCount; the loop fills 0 to ScriptRefCount-1.
            ReDim Scripts(ScriptRefCount)
            ReDim ScriptOffsets(ScriptRefCount)
            BR.BaseStream.Seek(ScriptRefOffset, SeekOrigin.Begin)
            Dim StringChar As Char
            Dim StringEnded As Boolean
            For i = 0 To ScriptRefCount - 1
                StringChar = "1"
                StringEnded = False
                ScriptOffsets(i) = BR.BaseStream.Position
                ' Same null-run handling as the tag names: nulls after a string are consumed, and
                ' the next string starts at the first non-null byte.
                Do
                    StringChar = BR.ReadChar
                    If StringChar = Nothing Then StringEnded = True
                    If StringEnded = True And StringChar <> Nothing Then BR.BaseStream.Seek(-1, SeekOrigin.Current) : Exit Do
                    If StringChar <> Nothing Then Scripts(i) += StringChar
                Loop
            Next
            BR.Close()
            BR = Nothing
        End Sub

        Private Sub LoadHalo1BspInfo()
            Dim stream As New System.IO.FileStream(MapFile, System.IO.FileMode.Open)
            Dim BR As New System.IO.BinaryReader(stream)
            ' The BSP count and pointer are read at byte 1444 of the first tag's metadata.
            BR.BaseStream.Seek(Tags(0).MetaOffset + 1444, SeekOrigin.Begin)
            BspCount = BR.ReadInt32
            ' This local shadows the BspOffset field, so the field is not updated in the Halo1
            ' path.
            Dim BspOffset As Long = BR.ReadInt32 - MapMagic
            ' Each Halo1 BSP entry is 32 bytes.
            If BspCount < 0 OrElse BspOffset + CLng(BspCount) * 32 > BR.BaseStream.Length Then
                BR.Close()
                stream.Close()
                Throw New InvalidDataException("Invalid map.")
            End If
            ' A BspCount of 0 makes Bsp empty, and both loops below then do nothing.
            ReDim Bsp(BspCount - 1)
            BR.BaseStream.Seek(BspOffset, SeekOrigin.Begin)
            For i = 0 To BspCount - 1
                ' Records where Offset, Size and Magic sit in the file, alongside their values.
                Bsp(i).OffsetOffset = BR.BaseStream.Position
                Bsp(i).Offset = BR.ReadInt32
                Bsp(i).SizeOffset = BR.BaseStream.Position
                Bsp(i).Size = BR.ReadInt32
                Bsp(i).MagicOffset = BR.BaseStream.Position
                Bsp(i).Magic = BR.ReadInt32
                ' Skips 16 bytes, so the tag ID is the last Int32 of the 32-byte entry
                ' (4+4+4+16+4).
                BR.BaseStream.Seek(BR.BaseStream.Position + 16, SeekOrigin.Begin)
                Bsp(i).TagID = BR.ReadInt32
            Next
            For i = 0 To UBound(Bsp, 1)
                For i2 = 0 To TagCount - 1
                    ' TagID and Identifier are both strings of an Int32. A match gives that tag
                    ' the BSP's offset and size, and MapMagic is not subtracted from them.
                    If Bsp(i).TagID = Tags(i2).Identifier Then
                        Tags(i2).MetaOffset = Bsp(i).Offset
                        Tags(i2).MetaSize = Bsp(i).Size
                    End If
                Next
            Next
            BR.Close()
            stream.Close()
            BR = Nothing
            stream = Nothing
        End Sub

        Private Sub LoadHalo2BspInfo()
            Dim stream As New System.IO.FileStream(MapFile, System.IO.FileMode.Open)
            Dim BR As New System.IO.BinaryReader(stream)
            ' If ScenarioIdent matches no tag, LocateByID returns -1 and indexing Tags would throw, so
            ' the reader and stream are closed and the same exception is thrown here.
            If LocateByID(ScenarioIdent) = -1 Then BR.Close() : stream.Close() : Throw New IndexOutOfRangeException("No tag has the scenario ID.")
            BR.BaseStream.Seek(Tags(LocateByID(ScenarioIdent)).MetaOffset + 528, SeekOrigin.Begin)
            BspCount = BR.ReadInt32
            ' Unlike the Halo1 path, this sets the BspOffset field.
            BspOffset = BR.ReadInt32 - MapMagic
            ' Each Halo2 BSP entry is 68 bytes, and each one is read by seeking to its own start.
            If BspCount < 0 OrElse BspOffset + CLng(BspCount) * 68 > BR.BaseStream.Length Then
                BR.Close()
                stream.Close()
                Throw New InvalidDataException("Invalid map.")
            End If
            ' The upper bound is BspCount; the loop fills 0 to BspCount-1.
            ReDim Bsp(BspCount)
            For i = 0 To BspCount - 1
                BR.BaseStream.Seek(BspOffset + (i * 68), SeekOrigin.Begin)
                Bsp(i).OffsetOffset = BR.BaseStream.Position
                Bsp(i).Offset = BR.ReadInt32
                Bsp(i).SizeOffset = BR.BaseStream.Position
                Bsp(i).Size = BR.ReadInt32
                Bsp(i).MagicOffset = BR.BaseStream.Position
                Bsp(i).Magic = BR.ReadInt32
                BR.BaseStream.Seek(8, SeekOrigin.Current)
                ' The BSP's tag ID lies at byte 24 of the entry and the lightmap ID at byte 32.
                ' Both are stored as indices into Tags, or -1 when no tag has that ID.
                Bsp(i).Tag = LocateByID(BR.ReadInt32)
                BR.BaseStream.Seek(4, SeekOrigin.Current)
                Bsp(i).Lightmap = LocateByID(BR.ReadInt32)
                ' Only a positive tag index updates that tag's offset and size. Otherwise a
                ' critical message box shows the BSP number, offset, size and tag index.
                If Bsp(i).Tag > 0 Then
                    Tags(Bsp(i).Tag).MetaOffset = Bsp(i).Offset
                    Tags(Bsp(i).Tag).MetaSize = Bsp(i).Size
                Else
                    MsgBox("EXCEPTION MWAHAHAHAHAHA!!!!!1!!1321!!!!1" & _
                           "one1!@!@" & "!!@#!123!@!" & vbCrLf & _
                           "Bsp Number: " & i.ToString & vbCrLf & _
                           "Bsp Offset: " & Hex(Bsp(i).Offset) & vbCrLf & _
                           "Bsp Size: " & Bsp(i).Size.ToString & vbCrLf & _
                           "Bsp Tag: " & Bsp(i).Tag.ToString, MsgBoxStyle.Critical, "EXCEPTION MUTHAFUCKA")
                End If
            Next
            BR.Close()
            stream.Close()
            BR = Nothing
            stream = Nothing
        End Sub

        ''' <summary>
        ''' Reads the 16-byte Halo2 tag entry x, which is TagsStart + 16x, into Tags(x). MetaOffset
        ''' is left as the raw stored pointer for Load to convert.
        ''' </summary>
        Private Sub GetTagInfo(ByVal x As Integer, ByVal BR As System.IO.BinaryReader)
            BR.BaseStream.Seek(TagsStart + (x * 16), SeekOrigin.Begin)
            Tags(x).IndexOffset = TagsStart + (x * 16)
            Tags(x).TagType = StrReverse(Chr(BR.ReadByte) + Chr(BR.ReadByte) + Chr(BR.ReadByte) + Chr(BR.ReadByte))
            Tags(x).Identifier = BR.ReadInt32
            ' The ID bytes are read twice, signed into Identifier and unsigned into BuildID. For
            ' example, bytes FF FF FF FF give "-1" and "4294967295".
            BR.BaseStream.Seek(-4, SeekOrigin.Current)
            Tags(x).BuildID = BR.ReadUInt32.ToString
            Tags(x).MetaOffset = BR.ReadInt32
            Tags(x).MetaSize = BR.ReadInt32
        End Sub

        ''' <summary>
        ''' Writes a new type into the empty last slot, then grows the array by one, keeping a spare
        ''' slot. After "scnr" and "bitm" the array is {"scnr", "bitm", Nothing}.
        ''' </summary>
        Private Sub AddTag(ByVal strTag As String)
            If Not IsTag(strTag) Then
                ExistingTags(UBound(ExistingTags)) = strTag
                ReDim Preserve ExistingTags(UBound(ExistingTags) + 1)
            End If
        End Sub

        ''' <summary>
        ''' For each tag whose type has no root node yet, collects every tag of that type as
        ''' children in tag order. The work grows with the square of TagCount.
        ''' </summary>
        Private Sub LoadTreeviewHalo2()
            ' This local shadows the TagTypeCount field, so building the tree does not change the
            ' count read from the index.
            Dim TagTypeCount As Integer

            Tree = New TreeView
            Tree.Nodes.Clear()
            For i = 0 To TagCount - 1
                Dim Master As New TreeNode
                Master.Tag = Tags(i).TagType
                Dim Found As Boolean = False
                ' Searches existing root nodes by their Tag. Only the first tag of each type leads
                ' to a new root node.
                For X2 = 0 To Tree.GetNodeCount(False) - 1
                    If Tree.Nodes.Item(X2).Tag = Master.Tag Then Found = True
                    If Found = True Then Exit For
                Next
                If Found = False Then
                    TagTypeCount = 0
                    For i2 = 0 To TagCount - 1
                        If Tags(i2).TagType = Tags(i).TagType Then
                            Dim Node As New TreeNode
                            Node.Text = Tags(i2).Filename
                            Node.Tag = i2
                            Master.Nodes.Add(Node)
                            TagTypeCount += 1
                        End If
                    Next
                    ' The root label is the type in brackets followed by DefineTagType's
                    ' description, such as "[scnr] Scenario".
                    Master.Text = "[" & Master.Tag & "] " & DefineTagType(Master.Tag)
                    If TagTypeCount > 0 Then
                        Tree.Nodes.Add(Master)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds the tree the same way as LoadTreeviewHalo2, including the local TagTypeCount that
        ''' shadows the field.
        ''' </summary>
        Private Sub LoadTreeviewHalo1()
            Dim TagTypeCount As Integer

            Tree = New TreeView
            Tree.Nodes.Clear()
            For i = 0 To TagCount - 1
                Dim Master As New TreeNode
                Master.Tag = Tags(i).TagType
                Dim Found As Boolean = False
                For X2 = 0 To Tree.GetNodeCount(False) - 1
                    If Tree.Nodes.Item(X2).Tag = Master.Tag Then Found = True
                    If Found = True Then Exit For
                Next
                If Found = False Then
                    TagTypeCount = 0
                    For i2 = 0 To TagCount - 1
                        If Tags(i2).TagType = Tags(i).TagType Then
                            Dim Node As New TreeNode
                            Node.Text = Tags(i2).Filename
                            Node.Tag = i2
                            Master.Nodes.Add(Node)
                            TagTypeCount += 1
                        End If
                    Next
                    Master.Text = "[" & Master.Tag & "] " & DefineTagType(Master.Tag)
                    If TagTypeCount > 0 Then
                        Tree.Nodes.Add(Master)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the index of the first tag whose Identifier equals intID, or -1. Identifier is a
        ''' string, so it is converted with CDbl before the compare; for example, "-1" matches -1.
        ''' </summary>
        Function LocateByID(ByVal intID As Integer) As Integer
            Dim Count As Integer
            For Count = 0 To TagCount - 1
                If CDbl(Tags(Count).Identifier) = intID Then Return Count
            Next Count
            Return -1
        End Function

        Function DefineTagType(ByVal Type As String) As String
            ' Maps a four-character type code, as produced by reversing the stored bytes, to a
            ' description. Codes not listed return "Unknown: " followed by the code.
            Select Case Type
                Case "matg" : Return "Match Globals"
                Case "sncl" : Return "Sound Class Definitions"
                Case "spk!" : Return "Dialogue Constants"
                Case "scnr" : Return "Scenario"
                Case "sky " : Return "Sky"
                Case "mode" : Return "Model"
                Case "shad" : Return "Shader"
                Case "stem" : Return "Shader Template"
                Case "spas" : Return "Shader Pass"
                Case "bitm" : Return "Bitmap Texture"

                Case "vrtx" : Return "Vertex Shader"
                Case "lens" : Return "Lens Flare"
                Case "weap" : Return "Weapon"
                Case "coll" : Return "Collision Geometry"
                Case "foot" : Return "Material Effect List"
                Case "snd!" : Return "Sound"
                Case "effe" : Return "Effect"
                Case "deca" : Return "Decal"
                Case "prt3" : Return "Particle"
                Case "pmov" : Return "Particle Physics"
                Case "sily" : Return "User Interface Option"
                Case "goof" : Return "Gametype Collection"
                Case "ligh" : Return "Light"
                Case "jpt!" : Return "Damage Effect"
                Case "nhdt" : Return "Heads-Up-Display Interface"
                Case "eqip" : Return "Equipment"
                Case "lsnd" : Return "Looping Sound"
                Case "proj" : Return "Projectile"
                Case "cont" : Return "Contrail"
                Case "pphy" : Return "Point Physics"
                Case "PRTM" : Return "Particle Model"
                Case "MGS2" : Return "Light Volume"
                Case "unic" : Return "Unicode String List"
                Case "mulg" : Return "Multiplayer Globals"
                Case "scen" : Return "Scenery"
                Case "vehi" : Return "Vehicle"
                Case "bloc" : Return "Obstacle"
                Case "char" : Return "Character"
                Case "styl" : Return "Situation-Specific AI Style"
                Case "mach" : Return "Machine"
                Case "bipd" : Return "Biped"
                Case "udlg" : Return "Unit Dialogue"
                Case "adlg" : Return "AI Dialogue"
                Case "trak" : Return "Camera Track"
                Case "garb" : Return "Garbage"
                Case "ant!" : Return "Antenna"
                Case "ssce" : Return "Sound Scenery"
                Case "snde" : Return "Sound Environment"
                Case "crea" : Return "Creature"
                Case "DECR" : Return "Decorator"
                Case "fog " : Return "Cluster Fog"
                Case "mdlg" : Return "Level Specific Dialogue"
                Case "sfx+" : Return "Global Sound Effects"
                Case "<fx>" : Return "DSP Effects"
                Case "snmx" : Return "Sound Mixture"
                Case "colo" : Return "Color Table"
                Case "hudg" : Return "Heads-Up-Display Globals"
                Case "wgtz" : Return "Widget Collection"
                Case "wigl" : Return "Widget Globals"
                Case "skin" : Return "User Interface Skin"
                Case "wgit" : Return "Widget"
                Case "bsdt" : Return "Breakable Surfaces"
                Case "gldf" : Return "Global Lighting Defaults"
                Case "ltmp" : Return "Lightmap"
                Case "sbsp" : Return "Structure Binary Separation Plane"
                Case "ugh!" : Return "Sound Diagnostics File"
                Case "ctrl" : Return "Control"
                Case "phmo" : Return "Havok Physics Model"
                Case "egor" : Return "Screen Effect"
                Case "weat" : Return "Weather"
                Case "vehc" : Return "Vehicle Collection"
                Case "hlmt" : Return "Object Properties"
                Case "fpch" : Return "Fog Patch"
                Case "jmad" : Return "JMS Animation Graph"
                Case "itmc" : Return "Item Collection"
                Case "clwd" : Return "Cloth Wind"
                Case "tdtl" : Return "Beam Trail"
                Case "phys" : Return "Physics"
                Case "actr" : Return "Actor"
                Case "actv" : Return "Actor Variant"
                Case "antr" : Return "Animation Graph"
                Case "DeLa" : Return "User Interface Widget"
                Case "dobc" : Return "Detail Object Collection"
                Case "font" : Return "Font"
                Case "glw!" : Return "Glow Particle System"
                Case "grhi" : Return "Grenade Heads-Up-Display Interface"
                Case "hmt " : Return "Heads-Up-Display Message Text"
                Case "hud#" : Return "Heads-Up-Display Counter"
                Case "lifi" : Return "Light Fixture"
                Case "metr" : Return "Meter"
                Case "mgs2" : Return "Light Volume"
                Case "mod2" : Return "Gearbox Model"
                Case "part" : Return "Particle"
                Case "pctl" : Return "Effect Particle System"
                Case "rain" : Return "Weather Particle System"
                Case "schi" : Return "Transparent Chicago Shader"
                Case "senv" : Return "Environment Shader"
                Case "sgla" : Return "Transparent Glass Shader"
                Case "sotr" : Return "Transparent Shader"
                Case "scex" : Return "Extended Chicago Shader"
                Case "soso" : Return "Model Shader"
                Case "smet" : Return "Transparent Meter Shader"
                Case "spla" : Return "Transparent Plasma Shader"
                Case "swat" : Return "Transparent Water Shader"
                Case "str#" : Return "String List"
                Case "unhi" : Return "Unit Heads-Up-Display Interface"
                Case "ustr" : Return "Unicode String List"
                Case "wind" : Return "Wind"
                Case "wphi" : Return "Weapon Heads-Up-Display Interface"
                Case "obje" : Return "Object"
                Case "devi" : Return "Device"
                Case "item" : Return "Item"
                Case "unit" : Return "Unit"
                Case "shdr" : Return "Shader"
                Case "vcky" : Return "Virtual Keyboard"
                Case "elec" : Return "Lightning"
                Case "cdmg" : Return "Continuous Damage Effect"
                Case "boom" : Return "Spheroid"
                Case "flag" : Return "Flag"
                Case "Soul" : Return "User Interface Widget Collection"

                Case "plac" : Return "Placeholder"
                Case "devc" : Return "Input Device Defaults"
                Case "tagc" : Return "Tag Collection"

                Case "mply" : Return "Multiplayer Scenario List"
                Case Else : Return "Unknown: " & Type
            End Select
        End Function

        ''' <summary>
        ''' Returns True if StrTag matches any slot, including the empty last one. A code of four
        ''' Chr(255) characters always returns False.
        ''' </summary>
        Function IsTag(ByVal StrTag As String) As Boolean
            Dim c As Integer
            For c = 0 To ExistingTags.GetUpperBound(0)
                If ExistingTags(c) = StrTag Then IsTag = True
            Next
            If StrTag = Chr(255) & Chr(255) & Chr(255) & Chr(255) Then IsTag = False
        End Function

        Function LocateByTagClassAndFilename(ByVal strDependencyTagClass As String, ByVal strDependencyFilename As String) As Integer
            Dim Count As Integer
            For Count = 0 To TagCount - 1
                ' The first tag matching both type and filename wins. And evaluates both
                ' comparisons every time.
                If Tags(Count).TagType = strDependencyTagClass And Tags(Count).Filename = strDependencyFilename Then Return Count
            Next Count
            Return -1
        End Function

        ''' <summary>
        ''' Tag is the filename and Class is the type code. They are passed to
        ''' LocateByTagClassAndFilename in that order.
        ''' </summary>
        Function IsTagName(ByVal Tag As String, ByVal [Class] As String) As Boolean
            If LocateByTagClassAndFilename([Class], Tag) = -1 Then
                Return False
            Else
                Return True
            End If
        End Function

        Function IsStringReference(ByVal Ref As Integer, ByVal Mask As Integer) As Boolean
            ' Accepts only Ref from 1 to ScriptRefCount-1, and then compares Mask with that
            ' string's length. Returning Nothing from a Boolean function gives False.
            If Ref > 0 And Ref < ScriptRefCount Then
                If Mask = Scripts(Ref).Length Then Return True
                Return Nothing
            End If

            Return Nothing
        End Function

        Function IsStringInIndex(ByVal [String] As String) As Boolean
            Dim i As Integer
            For i = 0 To ScriptRefCount - 1
                If Scripts(i) = [String] Then Return True
            Next i

            ' Nothing converts to False here when no script string matches.
            Return Nothing
        End Function

        Function FindString(ByVal [String] As String) As Integer
            ' Returns the first index whose string equals the argument, or -1.
            For FoundString As Integer = 0 To ScriptRefCount - 1
                If [String] = Scripts(FoundString) Then Return FoundString
            Next
            Return -1
        End Function

        ''' <summary>
        ''' A tag's size is the distance to the next tag's metadata. If the next tag is sbsp, the
        ''' size is measured to the tag after it instead, or to EndOfFile when that sbsp is the last
        ''' tag. The last tag measures to EndOfFile.
        ''' Example: offsets 1000 and 1600 give 600. Any other case returns 0.
        ''' </summary>
        Private Function GetMetaSize(ByVal TagNumber As Integer) As Long
            ' Called only from the Halo1 branch of Load. The Halo2 branch takes MetaSize from each
            ' tag entry instead.
            If TagNumber < TagCount - 1 Then
                If Tags(TagNumber + 1).TagType <> "sbsp" Then
                    Return Tags(TagNumber + 1).MetaOffset - Tags(TagNumber).MetaOffset
                ElseIf TagNumber = TagCount - 2 Then
                    Return EndOfFile - Tags(TagNumber).MetaOffset
                Else
                    Return Tags(TagNumber + 2).MetaOffset - Tags(TagNumber).MetaOffset
                End If
            ElseIf TagNumber = TagCount - 1 Then
                Return EndOfFile - Tags(TagNumber).MetaOffset
            End If
        End Function
#End Region

    End Structure

    ''' <summary>
    ''' Pairs a type and Identifier with a Location value.
    ''' </summary>
    Public Structure Dependency
        Public Type As String
        Public Identifier As Integer
        Public Location As Integer
    End Structure

    Public Structure StringReference
        Public Reference As Integer
        Public Mask As Integer
        Public Location As Integer
    End Structure

    Public Structure LoneID
        Public Identifier As Integer
        Public Location As Integer
    End Structure

    ''' <summary>
    ''' One tag's values. After Load, MetaOffset is a file offset. Identifier and BuildID come from
    ''' the same four bytes in Halo2.
    ''' </summary>
    Public Structure TagInfoStruct
        Public MetaOffset As Long ' Location in file of metadata
        Public Filename As String
        Public Identifier As String
        Public TagType As String
        Public BuildID As String
        ''' <summary>
        ''' Halo1 stores the converted name pointer here. Halo2 stores the stream position in the
        ''' string table where the name begins.
        ''' </summary>
        Public FilenameOffset As Long
        Public IndexOffset As Integer ' Location of this tag in the index
        Public MetaSize As Long ' Chunk size of metadata
        Public TagTypeParent As String ' Find extended Tag Class
        Public TagTypeOverlord As String ' Find root Tag Class
        Public Metadata() As Byte
        ''' <summary>
        ''' A jagged array holding separate byte blocks per tag.
        ''' </summary>
        Public Raw()() As Byte
        Public Node As TreeNode
    End Structure


    ''' <summary>
    ''' One BSP table entry. Halo1 fills TagID, while Halo2 fills Tag and Lightmap as indices into
    ''' Tags or -1.
    ''' </summary>
    Public Structure BspInformation
        Public Tag As Integer
        Public Offset As Integer
        Public Size As Integer
        Public Magic As Integer
        Public TagID As String
        ''' <summary>
        ''' These hold the file positions from which Offset, Size and Magic were read.
        ''' </summary>
        Public OffsetOffset As Integer
        Public SizeOffset As Integer
        Public MagicOffset As Integer
        Public Lightmap As Integer

        ' Sigh... we need an array for the data!
        Public RawChunkReflexive As Reflexive
        Public Data() As BspRawChunk
    End Structure

    Public Structure BspRawChunk
        Public Raw() As Byte
        ' The offset and size inside of the BspInformation struct are pretty obvious. The Header Size is the size of the raw data not including the tri stripes.
        Public Offset As Integer
        Public Size As Integer
        Public HeaderSize As Integer
        Public DataSize As Integer ' Size of tri stripe data :D
        Public InfoReflexive As Reflexive
        Public Info() As BspRawInfoBlock
        Public VertexCount As Short
        Public IndexCount As Short
        Public OffsetOffset As Integer
        Public SizeOffset As Integer
    End Structure

    Public Structure BspRawInfoBlock
        Public Size As Integer
        Public Offset As Integer
        Public Raw() As Byte
    End Structure

    ''' <summary>
    ''' Holds a count with an offset. Load fills only Count and Offset for VerticesStart and
    ''' IndicesStart.
    ''' </summary>
    Public Structure Reflexive
        Public Count As Integer
        Public Offset As Long
        Public Location As Integer
        Public Size As Integer
    End Structure

End Class
