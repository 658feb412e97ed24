Option Compare Text
Imports System.ComponentModel

Partial Public Class VisualEnumerator

    Public Event SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Private m_Members() As ItemStruct
    Public Structure ItemStruct
        Public Text As String
        Public Value As Integer

        ''' <summary>
        ''' Attribute names match case-insensitively under Option Compare Text; others are ignored,
        ''' and a missing one leaves its field unchanged.
        ''' </summary>
        Sub ReadStruct(ByVal List As System.Xml.XmlAttributeCollection)
            Dim xName As String
            For i = 0 To List.Count - 1
                xName = List.Item(i).Name
                If xName = "value" Then
                    Value = List.Item(i).InnerText
                ElseIf xName = "name" Then
                    Text = List.Item(i).InnerText
                End If
            Next i
        End Sub
    End Structure

    Sub New()
        MyBase.New()
        'This call is required by the Win Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns the first member whose Text matches the selection; no match or nothing selected
    ''' reads 0. Setting selects the member with that Value, or nothing when none has it.
    ''' </summary>
    Property Value() As Integer
        Get
            For i = 0 To m_Members.Length - 1
                If cmbEnum.Text = m_Members(i).Text Then Return m_Members(i).Value
            Next
        End Get
        Set(ByVal value As Integer)
            cmbEnum.SelectedIndex = -1
            For i = 0 To m_Members.Length - 1
                If m_Members(i).Value = value And m_Members(i).Text <> "" Then cmbEnum.SelectedIndex = cmbEnum.Items.IndexOf(m_Members(i).Text) : Exit For
            Next
        End Set
    End Property

    ''' <summary>
    ''' Empty texts are skipped, and each call appends to the list again.
    ''' </summary>
    Sub InitialCall(ByRef iItems() As ItemStruct, ByVal Name As String, Optional ByVal Description As String = "No Description Avaliable.")
        m_Members = iItems
        Me.lblName.Text = Name
        oToolTip.SetToolTip(lblName, Description)
        For i = 0 To m_Members.Length - 1
            If m_Members(i).Text <> "" Then Me.cmbEnum.Items.Add(m_Members(i).Text)
        Next
    End Sub

    Private Sub EnumChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEnum.SelectedIndexChanged
        'We simple pass the event on as part of our class.
        RaiseEvent SelectionChanged(Me, e)
    End Sub

End Class
