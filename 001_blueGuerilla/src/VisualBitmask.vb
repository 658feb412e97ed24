Option Compare Text
Imports System.ComponentModel
Partial Public Class VisualBitmask

#Region " components "
    Public Event BitChanged(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region
#Region " Properties N' Structure "
    'Here we define a structure for bits.
    Structure Bit
        ''' <summary>
        ''' A position, not a mask: the bit is 1 &lt;&lt; (ByteSize - Value). With ByteSize 7, Value
        ''' 0 gives 128 and Value 7 gives 1. Value must not exceed ByteSize.
        ''' </summary>
        Dim Value As Byte              'Value of the bit (0,1,2,3,4,16...)
        Dim Name As String             'Displayed name for the bit.
        Dim Description As String      'Description of the bit.
        Dim Container As CheckBox   'Basically we will need it in order to change the bit's value.

        Sub ReadStruct(ByVal List As System.Xml.XmlAttributeCollection)
            Dim xName As String
            For i = 0 To List.Count - 1
                xName = List.Item(i).Name
                If xName = "value" Then
                    Value = List.Item(i).InnerText
                ElseIf xName = "name" Then
                    Name = List.Item(i).InnerText
                ElseIf xName = "info" Then
                    Description = List.Item(i).InnerText
                End If
            Next i
        End Sub
    End Structure

    'This property provides  access to the value.
    'It basically turns on or off any bits that are checked in the visual bitmask.
    Private m_ByteSize As Byte
    ''' <summary>
    ''' Needs InitialCall to have run; members with no Name have no checkbox and are skipped.
    ''' </summary>
    Property Value() As Integer
        Get
            'Returns the value of the bits as an integer.
            Dim Values As Integer = 0
            For i = 0 To m_Members.Length - 1
                If m_Members(i).Name <> "" Then
                    If m_Members(i).Container.Checked Then
                        Values = Values Or 1 << (m_ByteSize - m_Members(i).Value)
                    End If
                End If
            Next
            Return Values
        End Get
        Set(ByVal Value As Integer)
            'Sets its own interpreation of an integer.
            'Changes all the bit's checks accordingly.
            For i = 0 To m_Members.Length - 1
                If m_Members(i).Name <> "" Then
                    ' Each changed check raises BitChanged, so one write can raise it several
                    ' times.
                    m_Members(i).Container.Checked = ((Value And 1 << (m_ByteSize - m_Members(i).Value)) >= 1)
                End If
            Next
        End Set
    End Property


    ''' <summary>
    ''' Base of every bit's shift; set it before reading or writing Value.
    ''' </summary>
    Property ByteSize() As Byte
        Get
            Return m_ByteSize
        End Get
        Set(ByVal Value As Byte)
            m_ByteSize = Value
        End Set
    End Property

    Property BitmaskName() As String
        Get
            Return Me.grpBitmask.Text
        End Get
        Set(ByVal Value As String)
            Me.grpBitmask.Text = Value
        End Set
    End Property

    'Read and write access to its bits.
    Private m_Members() As Bit
    ''' <summary>
    ''' Stores the array itself, so the checkboxes InitialCall adds show up in the caller's array.
    ''' </summary>
    Property Elements() As Bit()
        Get
            Return m_Members
        End Get
        Set(ByVal Value As Bit())
            m_Members = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Set Elements first; with none it returns without building anything. Each call adds another
    ''' set of checkboxes.
    ''' </summary>
    Sub InitialCall(Optional ByVal Description As String = "No Description Avaliable.")
        If m_Members Is Nothing Then Exit Sub
        'First set the Group Description
        oToolTip.SetToolTip(Me.grpBitmask, Description)
        Dim yPos As Integer
        'Here we set up the bits. We must add a checkbox container for them.
        For i = 0 To m_Members.Length - 1
            'If no name, the bit does not exist. Keep Looping...
            If m_Members(i).Name <> "" Then
                'Now everything goes inside a loop. So each bit we will add a control 
                'that represents that bit.
                yPos += 16 'Next Y position to make it appear just right.
                ' Each named bit adds 16; with the final 16 removed, three bits take the
                ' designer's 40 to 72.
                Me.Height += 16

                m_Members(i).Container = New CheckBox
                m_Members(i).Container.BackColor = Color.LightBlue
                m_Members(i).Container.FlatStyle = FlatStyle.Popup
                m_Members(i).Container.Size = New Size(494, 16)
                m_Members(i).Container.Location = New Point(8, yPos)
                m_Members(i).Container.Text = m_Members(i).Name
                m_Members(i).Container.Tag = m_Members(i).Value
                oToolTip.SetToolTip(m_Members(i).Container, IIf(m_Members(i).Description = "", "No Description Available.", m_Members(i).Description))
                'It's time to add some event handlers.
                AddHandler m_Members(i).Container.CheckedChanged, AddressOf BitChange
                'Now we can add the control.
                Me.grpBitmask.Controls.Add(m_Members(i).Container)
            End If
        Next
        ' With no named bits the control ends 16 shorter than it began.
        Me.Height -= 16
    End Sub

    'Here we pass the BitChanged Event as if it was part of the class and we want to
    'pass it on.
    Private Sub BitChange(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Sender is this control, not the checkbox, so handlers cannot tell which bit changed.
        RaiseEvent BitChanged(Me, e)
    End Sub

    Sub New()
        MyBase.New()
        'This call is required by the Win Form Designer.
        InitializeComponent()
    End Sub

End Class
