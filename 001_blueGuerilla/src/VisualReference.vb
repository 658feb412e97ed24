Option Compare Text
Imports System.ComponentModel

Partial Public Class VisualReference

    ''' <summary>
    ''' Set Type before InitialCall and Value; the default 0 matches neither member, so Value reads
    ''' 0 and ignores writes.
    ''' </summary>
    Enum Format
        TagReference = 1
        StringReference = 2
    End Enum

    Public Event NewReference(ByVal sender As Object, ByVal e As System.EventArgs)

    Sub New()
        MyBase.New()
        'This call is required by the Win Form Designer.
        InitializeComponent()
    End Sub

    Private m_Format As Format
    Property Type() As Format
        Get
            Return m_format
        End Get
        Set(ByVal Value As Format)
            m_format = Value
        End Set
    End Property

    'This property provides  access to the value.
    Private m_Map As Functions.Functions.HaloMapStruct 'We have to know these things for error testing.
    Property Value() As Integer
        Get
            Select Case m_format
                Case Format.TagReference
                    ' An unknown class and filename pair reads as -1; a match gives the tag's
                    ' Identifier, not its index.
                    Return If(m_Map.LocateByTagClassAndFilename(cmbAux.Text, cmbReference.Text) = -1, -1, m_Map.Tags(m_Map.LocateByTagClassAndFilename(cmbAux.Text, cmbReference.Text)).Identifier)
                Case Format.StringReference
                    ' An unknown string reads as 0, unlike -1 for tags.
                    Return IIf(m_Map.FindString(cmbReference.Text) = -1, 0, m_Map.FindString(cmbReference.Text))
            End Select
        End Get
        Set(ByVal Value As Integer)
            Select Case m_format
                Case Format.TagReference
                    Try
                        ' With no class given to InitialCall, the class comes from the tag found
                        ' by ID.
                        If m_Class = "" Then
                            cmbAux.Text = m_Map.Tags(m_Map.LocateByID(Value)).TagType
                        Else
                            cmbAux.Text = m_Class
                        End If
                        cmbReference.Text = m_Map.Tags(m_Map.LocateByID(Value)).Filename
                    Catch
                        'This is of "no class" and has no tagtype.
                        cmbAux.Text = ""
                        cmbReference.Text = ""
                    End Try
                    'If the combobox is empty then go load it with everything of that tag class.
                    If cmbReference.Items.Count = 0 Then
                        ' Filled once, with the class in cmbAux at the first write; a later class
                        ' change keeps the old entries.
                        For i = 0 To m_Map.TagCount - 1
                            If m_Map.Tags(i).TagType = cmbAux.Text Then
                                cmbReference.Items.Add(m_Map.Tags(i).Filename)
                            End If
                        Next
                    End If
                Case Format.StringReference
                    ' Value is an index into Scripts; the side box shows the string's length. The
                    ' empty string 0 is loaded as Nothing, so Len gives its length 0.
                    cmbReference.Text = m_Map.Scripts(Value)
                    cmbAux.Text = Len(m_Map.Scripts(Value))
            End Select
        End Set
    End Property

    Dim m_Class As String
    ''' <summary>
    ''' Call after Type is set, since the list setup branches on it.
    ''' </summary>
    Sub InitialCall(ByVal Name As String, ByRef iMap As Functions.Functions.HaloMapStruct, ByVal Description As String, _
                    Optional ByVal [Class] As String = "")
        'We do need to make the map global to this control to perform lookups and
        'stuff.
        m_Map = iMap
        m_Class = [Class]
        lblName.Text = Name
        oToolTip.SetToolTip(lblName, IIf(Description = "", "No Description Available.", Description))
        Select Case m_format
            Case Format.StringReference
                cmbReference.Sorted = False 'Can't sort strings!
                For i = 0 To m_Map.ScriptRefCount - 1
                    ' Empty entries are skipped, so a list position need not equal the Scripts
                    ' index.
                    If m_Map.Scripts(i) <> "" Then
                        cmbReference.Items.Add(m_Map.Scripts(i))
                    End If
                Next
            Case Format.TagReference
                cmbReference.Sorted = True
        End Select
    End Sub

    ''' <summary>
    ''' Also runs when Value is written; unknown text turns red and raises nothing.
    ''' </summary>
    Private Sub RefChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbReference.TextChanged
        'Check for errors again
        Select Case m_format
            Case Format.StringReference
                If m_Map.IsStringInIndex(cmbReference.Text) Then
                    cmbReference.ForeColor = Color.Black
                    cmbAux.Text = cmbReference.Text.Length.ToString
                    RaiseEvent NewReference(Me, e)
                Else
                    cmbReference.ForeColor = Color.Red
                End If
            Case Format.TagReference
                If m_Map.IsTagName(cmbReference.Text, cmbAux.Text) Then
                    cmbReference.ForeColor = Color.Black
                    RaiseEvent NewReference(Me, e)
                Else
                    cmbReference.ForeColor = Color.Red
                End If
        End Select
    End Sub

End Class
