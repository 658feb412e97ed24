Imports System.IO

Public Class VisualTag

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim msXML As Xml.XmlDocument
    Dim hmsMap As Functions.Functions.HaloMapStruct
    Dim mnITag As Integer
    Dim nlTag As Xml.XmlNodeList

    'Pretty much just draw the vrxMAIN, and set the thing to it and go from there
    Public Sub InitialCall(ByRef iMap As Functions.Functions.HaloMapStruct, ByVal iTag As Integer, ByVal Doc As String, ByVal Magic As Long)
        hmsMap = iMap
        mnITag = iTag
        msXML = New Xml.XmlDocument
        msXML.Load(Doc)
        nlTag = msXML.ChildNodes

        'Add the Main structure to the tabcontrol
        vrxMain.cmbBlock.Items.Add("Main")
        vrxMain.cmbBlock.SelectedIndex = 0
        ' Kept disabled while the view is built, then enabled again.
        vrxMain.Enabled = False
        Dim tAttrib As Xml.XmlAttributeCollection = nlTag(0).Attributes
        Dim nSize As Integer
        For X As Integer = 0 To tAttrib.Count - 1
            If tAttrib(X).Name = "size" Then
                Try
                    ' A value shorter than two characters makes Substring throw, so the catch
                    ' below retries it as decimal; "0x10" gives 16, "8" gives 8.
                    If tAttrib.Item(X).InnerText.Substring(0, 2) = "0x" Then
                        nSize = Convert.ToInt32(tAttrib.Item(X).InnerText.Substring(2), 16)
                    Else
                        nSize = Convert.ToInt32(tAttrib.Item(X).InnerText, 10)
                    End If
                Catch ex As Exception
                    Try
                        nSize = Convert.ToInt32(tAttrib.Item(X).InnerText, 10)
                    Catch exc As Exception
                        ' If both parses fail, nSize stays 0 and the view is still built with that
                        ' size.
                        MsgBox("Sort of handled exception: " & exc.Message, MsgBoxStyle.Critical, "Exc3ption!")
                    End Try
                End Try
            End If
        Next
        'Call the visual reflexive initial call
        vrxMain.InitialCall(hmsMap, mnITag, nlTag(0), nSize, Magic, 0, True)
        vrxMain.Enabled = True
        MyBase.Height = vrxMain.Height

    End Sub

    Public Sub Save()
        ' FileMode.Open needs an existing map file and writes over bytes in place without
        ' truncating it.
        Using bWriter As New BinaryWriter(New FileStream(hmsMap.MapFile, FileMode.Open))
            Call vrxMain.Save(bWriter)
        End Using
    End Sub
End Class
