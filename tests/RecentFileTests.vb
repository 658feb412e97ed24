''' <summary>
''' Saves two map paths through one RecentFile, the first one twice, then reads them through a
''' second instance with the same name and session. That instance must list them newest first, with
''' the repeated path listed once. Once a listed file is deleted, a fresh read drops it. A GUID in
''' the name keeps each run's list file apart, and Finally deletes that file.
''' </summary>
Public Class RecentFileTests
    ''' <summary>The list lives in a file beside the program (the test host here); it is removed afterwards.</summary>
    <Fact>
    Sub ListsSavedPathsMostRecentFirstWithoutDeletedFiles()
        Dim Name As String = "tests-" & Guid.NewGuid.ToString("N")
        Dim First As String = TestMaps.WriteHalo2(), Second As String = TestMaps.WriteHalo1()
        Try
            Dim Writer As New Functions.RecentFile With {.Application_Name = Name, .Session_ID = "619259"}
            Writer.SaveItem(First)
            Writer.SaveItem(Second)
            Writer.SaveItem(First)
            Dim Reader As New Functions.RecentFile With {.Application_Name = Name, .Session_ID = "619259"}
            Assert.Equal({First, Second}, Reader.GetRecentFilesList.Rows.Cast(Of DataRow).Select(Function(Row) CStr(Row(0))))
            File.Delete(Second)
            Assert.Equal({First}, Reader.GetRecentFilesList.Rows.Cast(Of DataRow).Select(Function(Row) CStr(Row(0))))
        Finally
            File.Delete(Path.Combine(Application.StartupPath, Name & "_619259.recent"))
        End Try
    End Sub
End Class
