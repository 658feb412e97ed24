''' <summary>
''' MainForm in-process, as the program runs it. API:
''' <list type="bullet">
''' <item>Program.Start(Optional MapPath) As MainForm: New MainForm, Show, DoEvents (as Main does, without
''' Application.Run); with MapPath, opens it as a user does, File > Open with the dialog answered (Open).
''' The caller disposes the form (Using).</item>
''' <item>Program.Open(Form, MapPath): File > Open (mnuFileOpen.PerformClick) with MapPath given to the dialog.</item>
''' <item>Program.Item(Of T)(Form, Name): a Friend/Private member of the form by name (controls, menu items,
''' fields), e.g. Item(Of MenuItem)(Form, "mnuFileOpen").PerformClick().</item>
''' <item>Program.Answer(Action, ParamArray Answers): runs Action; each modal window it shows takes the next
''' answer, in order: a message box a DialogResult (Yes, No, OK, Cancel: its button is clicked), an
''' Open/Save file dialog a path String (typed into its file name box and accepted), a folder dialog a path
''' String (selected and accepted); Nothing cancels a dialog. Once the answers run out, message boxes are
''' closed and dialogs cancelled. Returns the message box texts joined by "|" (Nothing when none showed).
''' If answering fails inside the dialog (Mono's own code throws), the dialog is closed and Answer throws.</item>
''' </list>
''' Run-time files: under dotnet test, Application.StartupPath is the SDK's test host folder. The first Start
''' copies the program's run-time folders (Data, Libraries, Images, Plugins, Tag Templates as far as the build
''' output has them) there, and Images (folder.ico) into the current directory (Test Library loads it from
''' there); what it created, and MainForm's recent-files list there, is removed when the test domain unloads.
''' Files or folders that were there already are left alone.
''' </summary>
Public Module Program
    Private Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
    Private Prepared As Boolean
    Private Failure As Exception

    Public Function Start(Optional ByVal MapPath As String = Nothing) As MapEditor.MainForm
        PrepareRunTimeFiles()
        Dim Form As New MapEditor.MainForm
        Form.Show()
        Application.DoEvents()
        If MapPath IsNot Nothing Then Open(Form, MapPath)
        Return Form
    End Function

    Public Sub Open(ByVal Form As MapEditor.MainForm, ByVal MapPath As String)
        Answer(Sub() Item(Of MenuItem)(Form, "mnuFileOpen").PerformClick(), MapPath)
        Application.DoEvents()
    End Sub

    Public Function Item(Of T)(ByVal Form As Object, ByVal Name As String) As T
        Dim Prop As Reflection.PropertyInfo = Form.GetType.GetProperty(Name, Flags)
        If Prop IsNot Nothing Then Return CType(Prop.GetValue(Form), T)
        Return CType(Form.GetType.GetField(Name, Flags).GetValue(Form), T)
    End Function

    Public Function Answer(ByVal Action As Action, ByVal ParamArray Answers() As Object) As String
        Dim Texts As String = Nothing
        Dim Queue As New Queue(Of Object)(Answers)
        Dim Answered As New HashSet(Of Form)
        Dim Answerer As New Timer With {.Interval = 50}
        AddHandler Answerer.Tick, Sub()
                                      For Each Modal As Form In Application.OpenForms.Cast(Of Form).ToArray
                                          Dim Kind As String = Modal.GetType.Name
                                          If (Kind <> "MessageBoxForm" AndAlso Kind <> "DialogForm") OrElse Not Modal.Visible OrElse Not Answered.Add(Modal) Then Continue For
                                          Dim Reply As Object = If(Queue.Count > 0, Queue.Dequeue, Nothing)
                                          If Kind = "MessageBoxForm" Then Texts = If(Texts Is Nothing, "", Texts & "|") & CStr(Modal.GetType.GetField("msgbox_text", Flags).GetValue(Modal))
                                          ' Posted, so that a window the reply opens (e.g. an overwrite prompt) runs outside this tick.
                                          Modal.BeginInvoke(New MethodInvoker(Sub() Give(Modal, Reply)))
                                      Next
                                  End Sub
        Failure = Nothing
        Answerer.Start()
        Try
            Action()
        Finally
            Answerer.Dispose()
        End Try
        If Failure IsNot Nothing Then Throw New InvalidOperationException("Answering a window failed.", Failure)
        Return Texts
    End Function

    ''' <summary>Work posted to the window loses its exceptions: a failure closes the window and Answer throws it.</summary>
    Private Sub Give(ByVal Modal As Form, ByVal Reply As Object)
        Try
            GiveTo(Modal, Reply)
        Catch Ex As Exception
            Failure = If(Ex.InnerException, Ex)
            Modal.Close()
        End Try
    End Sub

    ''' <summary>Mono's message box form has a click handler per button (YesClick, NoClick, OkClick, ...);
    ''' a common dialog's form holds its dialog in "owner", whose handlers accept or cancel it.</summary>
    Private Sub GiveTo(ByVal Modal As Form, ByVal Reply As Object)
        If Modal.GetType.Name = "MessageBoxForm" Then
            If TypeOf Reply Is DialogResult Then
                Modal.GetType.GetMethod(Reply.ToString & "Click", Flags Or Reflection.BindingFlags.IgnoreCase).Invoke(Modal, {Modal, EventArgs.Empty})
            Else
                Modal.Close()
            End If
            Return
        End If
        Dim Dialog As CommonDialog = CType(GetType(CommonDialog).GetNestedType("DialogForm", Flags).GetField("owner", Flags).GetValue(Modal), CommonDialog)
        Dim Folder As FolderBrowserDialog = TryCast(Dialog, FolderBrowserDialog)
        If Folder IsNot Nothing Then
            If Reply Is Nothing Then
                GetType(FolderBrowserDialog).GetMethod("OnClickCancelButton", Flags).Invoke(Folder, {Modal, EventArgs.Empty})
            Else
                GetType(FolderBrowserDialog).GetField("selectedPath", Flags).SetValue(Folder, CStr(Reply))
                GetType(FolderBrowserDialog).GetMethod("OnClickOKButton", Flags).Invoke(Folder, {Modal, EventArgs.Empty})
            End If
            Return
        End If
        ' Closing a file dialog stops its thumbnail thread, which holds this lock while it waits for this
        ' thread: take the lock first, or try again once the pending work has run.
        Dim View As ListView = CType(GetType(FileDialog).GetField("mwfFileView", Flags).GetValue(Dialog), ListView)
        Dim Creator As Object = View.GetType.GetField("thumbCreator", Flags).GetValue(View)
        Dim Lock As Object = If(Creator Is Nothing, New Object, Creator.GetType.GetField("lockobject", Flags).GetValue(Creator))
        If Not Threading.Monitor.TryEnter(Lock) Then
            Modal.BeginInvoke(New MethodInvoker(Sub() Give(Modal, Reply)))
            Return
        End If
        Try
            If Reply Is Nothing Then
                GetType(FileDialog).GetMethod("OnClickCancelButton", Flags).Invoke(Dialog, {Modal, EventArgs.Empty})
            Else
                ' Mono opens the folder it used last, which may be gone; the reply is a full path.
                CType(Dialog, FileDialog).CheckPathExists = False
                CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(Dialog), ComboBox).Text = CStr(Reply)
                GetType(FileDialog).GetMethod("OnClickOpenSaveButton", Flags).Invoke(Dialog, {Modal, EventArgs.Empty})
            End If
        Finally
            CType(Dialog, FileDialog).CheckPathExists = True
            Threading.Monitor.Exit(Lock)
        End Try
    End Sub

    Private Sub PrepareRunTimeFiles()
        If Prepared Then Return
        Prepared = True
        Dim Made As New List(Of String)
        Dim Output As String = AppDomain.CurrentDomain.BaseDirectory
        For Each Name As String In {"Data", "Libraries", "Images", "Plugins", "Tag Templates"}
            If Directory.Exists(Path.Combine(Output, Name)) Then CopyMissing(Path.Combine(Output, Name), Path.Combine(Application.StartupPath, Name), Made)
        Next
        CopyMissing(Path.Combine(Output, "Images"), Path.GetFullPath("Images"), Made)
        Dim RecentList As String = Path.Combine(Application.StartupPath, "ADI_619259.recent")
        If Not File.Exists(RecentList) Then Made.Add(RecentList)
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub()
                                                             Made.Reverse()
                                                             For Each Item As String In Made
                                                                 If File.Exists(Item) Then File.Delete(Item)
                                                                 If Directory.Exists(Item) Then Directory.Delete(Item, True)
                                                             Next
                                                         End Sub
    End Sub

    ''' <summary>Copies a file, or a folder's files, to Target where missing; adds what it created to Made.</summary>
    Private Sub CopyMissing(ByVal Source As String, ByVal Target As String, ByVal Made As List(Of String))
        If Directory.Exists(Source) Then
            If Not Directory.Exists(Target) Then Made.Add(Directory.CreateDirectory(Target).FullName)
            For Each Entry As String In Directory.GetFileSystemEntries(Source)
                CopyMissing(Entry, Path.Combine(Target, Path.GetFileName(Entry)), Made)
            Next
        ElseIf Not File.Exists(Target) Then
            File.Copy(Source, Target)
            Made.Add(Target)
        End If
    End Sub
End Module
