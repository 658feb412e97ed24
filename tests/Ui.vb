''' <summary>Helpers for tests that drive WinForms code under Mono and Xvfb.</summary>
Public Module Ui
    ''' <summary>Runs Action, closing each message box it shows; returns their texts joined by "|"
    ''' (Nothing when none was shown). A timer ticks inside the box's modal loop and closes it.</summary>
    Public Function DismissMessages(ByVal Action As Action) As String
        Dim Texts As String = Nothing
        Dim Closer As New Timer With {.Interval = 50}
        AddHandler Closer.Tick, Sub()
                                    For Each Box As Form In Application.OpenForms.Cast(Of Form).Where(Function(F) F.GetType.Name = "MessageBoxForm").ToArray
                                        ' Mono's message box form keeps its text in this field.
                                        Dim Text As Object = Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box)
                                        Texts = If(Texts Is Nothing, "", Texts & "|") & CStr(Text)
                                        Box.Close()
                                    Next
                                End Sub
        Closer.Start()
        Try
            Action()
        Finally
            Closer.Dispose()
        End Try
        Return Texts
    End Function

    ''' <summary>Every control below Parent, depth first.</summary>
    Public Function AllControls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(C) {C}.Concat(AllControls(C)))
    End Function
End Module
