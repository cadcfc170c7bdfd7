Imports System.IO
Imports System.Reflection

' Run inside FileChecker's process by ProgramRun, on the open main form: each drives the form's
' own handlers and prints what the pages show.
Public Module Scripts

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Private Function Member(f As Object, name As String) As Object
        Dim t As Type = f.GetType()
        While t IsNot Nothing
            Dim fi As FieldInfo = t.GetField(name, Flags Or BindingFlags.DeclaredOnly)
            If fi IsNot Nothing Then Return fi.GetValue(f)
            Dim pi As PropertyInfo = t.GetProperty(name, Flags Or BindingFlags.DeclaredOnly)
            If pi IsNot Nothing Then Return pi.GetValue(f, Nothing)
            t = t.BaseType
        End While
        Throw New MissingMemberException(name)
    End Function

    Private Sub Handler(f As Form, name As String)
        f.GetType().GetMethod(name, Flags).Invoke(f, New Object() {f, EventArgs.Empty})
    End Sub

    Private Function ModuleCall(f As Form, moduleName As String, method As String, ParamArray args As Object()) As Object
        Dim m As Type = f.GetType().Assembly.GetType("FileChecker." & moduleName)
        Return m.GetMethod(method, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Nothing, args)
    End Function

    Private Sub PrintList(f As Form, name As String)
        Dim lv As ListView = CType(Member(f, name), ListView)
        For Each it As ListViewItem In lv.Items
            Console.WriteLine(name & "=" & String.Join(" | ", it.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text)) &
                              " {" & it.ForeColor.Name & "}")
        Next
    End Sub

    Private Sub PrintTree(name As String, nodes As TreeNodeCollection, depth As Integer)
        For Each tn As TreeNode In nodes
            Console.WriteLine(name & "=" & New String("-"c, depth) & tn.Text & " {" & tn.ForeColor.Name & "}" & If(tn.Tag IsNot Nothing, " #" & tn.Tag.ToString, ""))
            PrintTree(name, tn.Nodes, depth + 1)
        Next
    End Sub

    Private Sub Print(name As String, value As Object)
        Console.WriteLine(name & "=" & If(value Is Nothing, "", value.ToString))
    End Sub

    ' The start alone: frmMain_Load has run MainStartup and opened the project of the command line.
    Public Sub Opened(f As Form)
        Print("Text", f.Text)
        PrintTree("Template", CType(Member(f, "TreeViewFolderTemplate"), TreeView).Nodes, 0)
        PrintTree("Project", CType(Member(f, "TreeViewProject"), TreeView).Nodes, 0)
        PrintList(f, "ListViewMissing")
        PrintList(f, "ListViewExtraneous")
        PrintList(f, "ListViewInvalidFolderNames")
        Print("Status", CType(Member(f, "StatusBar1"), StatusBar).Text)
    End Sub

    Private Function ModuleField(f As Form, moduleName As String, name As String) As Object
        Dim m As Type = f.GetType().Assembly.GetType("FileChecker." & moduleName)
        Return m.GetField(name, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(Nothing)
    End Function

    ' File > Open of a classic (EDI) delivery project: the project type dialog (answered by the
    ' run) and the template's missing folders.
    Public Sub OpenClassic(f As Form)
        Dim settings As Type = f.GetType().Assembly.GetType("FileChecker.My.MySettings")
        Dim s As Object = settings.GetProperty("Default").GetValue(Nothing, Nothing)
        settings.GetProperty("ENABLE_CLASSIC_ELECTRONIC_DELIVERY").SetValue(s, True, Nothing)
        Dim path As String = CStr(ModuleField(f, "modMain", "ProjectPath"))
        f.GetType().GetMethod("OpenProject", Flags).Invoke(f, New Object() {path, False})
        Print("Text", f.Text)
        PrintList(f, "ListViewMissing")
        PrintTree("Template", CType(Member(f, "TreeViewFolderTemplate"), TreeView).Nodes, 0)
    End Sub

    ' A classic delivery project's Pedds page (through Test All): the manifest, the signature
    ' files and the SHA-1 of each file.
    Public Sub PeddsClassic(f As Form)
        Dim settings As Type = f.GetType().Assembly.GetType("FileChecker.My.MySettings")
        Dim s As Object = settings.GetProperty("Default").GetValue(Nothing, Nothing)
        settings.GetProperty("ENABLE_CLASSIC_ELECTRONIC_DELIVERY").SetValue(s, True, Nothing)
        f.GetType().GetMethod("OpenProject", Flags).Invoke(f, New Object() {CStr(ModuleField(f, "modMain", "ProjectPath")), False})
        Handler(f, "MenuItemTestAll_Click")
        PrintList(f, "ListViewPedds")
        PrintList(f, "ListViewPeddsAll")
        PrintList(f, "ListViewSignatureFilesAll")
        PrintList(f, "ListViewDiskFiles")
        PrintList(f, "ListViewNotSignedSealed")
    End Sub

    ' A classic delivery project's Sheet Info page (the delivered sheets against Index.xml, and
    ' every sheet Index.xml holds), then the MicroStation page's Design Attributes.
    Public Sub SheetInfoClassic(f As Form)
        Dim settings As Type = f.GetType().Assembly.GetType("FileChecker.My.MySettings")
        Dim s As Object = settings.GetProperty("Default").GetValue(Nothing, Nothing)
        settings.GetProperty("ENABLE_CLASSIC_ELECTRONIC_DELIVERY").SetValue(s, True, Nothing)
        f.GetType().GetMethod("OpenProject", Flags).Invoke(f, New Object() {CStr(ModuleField(f, "modMain", "ProjectPath")), False})
        CType(Member(f, "TabControlMain"), TabControl).SelectedTab = CType(Member(f, "TabPageSheetInfo"), TabPage)
        PrintList(f, "ListViewSheetInfo")
        PrintList(f, "ListViewSheetInfoAll")
        Print("Status", CType(Member(f, "StatusBar1"), StatusBar).Text)
        CType(Member(f, "TabControlMain"), TabControl).SelectedTab = CType(Member(f, "TabPageMicroStationFiles"), TabPage)
        PrintList(f, "ListViewAttributeData")
        PrintList(f, "ListViewAttributeDataAll")
    End Sub

    ' A comment on a row (double-click, the comment dialog) saved with the project.
    Public Sub Comment(f As Form)
        Handler(f, "MenuItemTestAll_Click")
        Dim lv As ListView = CType(Member(f, "ListViewMSFileNames"), ListView)
        f.GetType().GetField("SelectedListViewItem", Flags).SetValue(f, lv.Items(0))
        f.GetType().GetMethod("ListViewComments_DoubleClick", Flags).Invoke(f, New Object() {lv, EventArgs.Empty})
        Print("Tag", lv.Items(0).Tag)
        f.GetType().GetMethod("SaveComments", Flags, Nothing, New Type() {GetType(Boolean)}, Nothing).Invoke(f, New Object() {False})
        Print("Status", CType(Member(f, "StatusBar1"), StatusBar).Text)
    End Sub

    ' Comments > Open: a comments file read into the project (the file dialog and the reload
    ' question answered by the run), then the MicroStation page shows it on its row.
    Public Sub CommentsOpen(f As Form)
        Handler(f, "MenuItemCommentsOpen_Click")
        Handler(f, "MenuItemTestAll_Click")
        For Each it As ListViewItem In CType(Member(f, "ListViewMSFileNames"), ListView).Items
            Print("Comment", it.Text & " | " & If(it.Tag Is Nothing, "", it.Tag.ToString))
        Next
    End Sub

    ' Help > About, User Feedback, ReadMe notes, then File > Exit.
    Public Sub HelpAndExit(f As Form)
        Handler(f, "frmAbout_Click")
        Handler(f, "MenuItemUserFeedback_Click")
        Handler(f, "MenuItemReadMeNotes_Click")
        For Each o As Form In Application.OpenForms
            Print("Open", o.Text)
        Next
        Handler(f, "MenuItemExit_Click")
        Print("Closed", f.IsDisposed OrElse Not f.Visible)
    End Sub

    ' File > Open and Test All: the folder dialog (answered by the run), then every page.
    Public Sub OpenAndTestAll(f As Form)
        Handler(f, "MenuItemOpenAndTestAll_Click")
        Print("Text", f.Text)
        PrintList(f, "ListViewMSFileNames")
    End Sub

    ' File > Test All: every page is processed.
    Public Sub TestAll(f As Form)
        Handler(f, "MenuItemTestAll_Click")
        PrintList(f, "ListViewProjectFiles")
        PrintList(f, "ListViewProjectFilesAll")
        PrintList(f, "ListViewDuplicateFileNames")
        PrintList(f, "ListViewMSFileNames")
        PrintList(f, "ListViewMSFileNamesAll")
        PrintList(f, "ListViewCriticalFileReport")
        For Each item As Object In CType(Member(f, "ComboBoxQCFileList"), ComboBox).Items
            Print("QCReportFile", Path.GetFileName(item.ToString))
        Next
        PrintList(f, "ListViewQCReport")
        Print("Status", CType(Member(f, "StatusBar1"), StatusBar).Text)
    End Sub

    ' Reload Data on the Project Files page after a file changed on disk.
    Public Sub Reload(f As Form)
        Handler(f, "MenuItemTestAll_Click")
        CType(Member(f, "TabControlMain"), TabControl).SelectedTab = CType(Member(f, "TabPageProjectFiles"), TabPage)
        PrintList(f, "ListViewProjectFiles")
        File.WriteAllText(Path.Combine(CStr(ModuleField(f, "modMain", "ProjectPath")), "drainage", "empty.txt"), "no longer empty")
        Handler(f, "MenuItemReloadData_Click")
        Print("Reloaded", "")
        PrintList(f, "ListViewProjectFiles")
    End Sub

    ' The Distribution page.
    Public Sub Distribution(f As Form)
        Dim tabs As TabControl = CType(Member(f, "TabControlMain"), TabControl)
        Dim page As TabPage = CType(Member(f, "TabPageFileDistribution"), TabPage)
        tabs.SelectedTab = page
        For Each c As Control In page.Controls
            If TypeOf c Is Label Then Print("Label", c.Text)
            If TypeOf c Is ProgressBar Then Print("Bar", CType(c, ProgressBar).Value.ToString & "/" & CType(c, ProgressBar).Maximum.ToString)
        Next
    End Sub

    ' The Search page: a regular expression on the name, then Reset.
    Public Sub Search(f As Form)
        Handler(f, "MenuItemSearch_Click")
        CType(Member(f, "CheckBoxREName"), CheckBox).Checked = True
        CType(Member(f, "TextBoxNameFilter"), TextBox).Text = "^rd.*plan"
        CType(Member(f, "ButtonSearch"), Button).PerformClick()
        PrintList(f, "ListViewSearchResults")
        CType(Member(f, "ButtonReset"), Button).PerformClick()
        Print("NameFilter", CType(Member(f, "TextBoxNameFilter"), TextBox).Text)
        Print("Results", CType(Member(f, "ListViewSearchResults"), ListView).Items.Count)
    End Sub

    ' The Search page: text in the files of one type; then the same text in all types, which asks
    ' first (answered No by the run).
    Public Sub SearchText(f As Form)
        Handler(f, "MenuItemSearch_Click")
        CType(Member(f, "ComboBoxTypeFilter"), ComboBox).Text = "*.doc,*.txt,*.rtf"
        CType(Member(f, "TextBoxSearchText"), TextBox).Text = "other"
        CType(Member(f, "ButtonSearch"), Button).PerformClick()
        PrintList(f, "ListViewSearchResults")
        CType(Member(f, "ListViewSearchResults"), ListView).Items.Clear()
        CType(Member(f, "ComboBoxTypeFilter"), ComboBox).Text = "[All Types]"
        CType(Member(f, "ButtonSearch"), Button).PerformClick()
        Print("AllTypes", CType(Member(f, "ListViewSearchResults"), ListView).Items.Count)
    End Sub

    ' The Search page: names that contain a text (a leading "*") among files of the chosen types.
    Public Sub SearchContains(f As Form)
        Handler(f, "MenuItemSearch_Click")
        CType(Member(f, "TextBoxNameFilter"), TextBox).Text = "*plan"
        CType(Member(f, "ComboBoxTypeFilter"), ComboBox).Text = "*.dgn,*.shg,*.plg"
        CType(Member(f, "ButtonSearch"), Button).PerformClick()
        PrintList(f, "ListViewSearchResults")
    End Sub

    ' The Project Files page's required files of a digital delivery, after Test All.
    Public Sub RequiredFiles(f As Form)
        Handler(f, "MenuItemTestAll_Click")
        PrintList(f, "ListViewRequiredEDFiles")
    End Sub

    ' Reports > Create Report after Test All, into the file the report dialog is given.
    Public Sub Report(f As Form)
        Handler(f, "MenuItemTestAll_Click")
        CType(Member(f, "ButtonCreateReport"), Button).PerformClick()
        Print("Status", CType(Member(f, "StatusBar1"), StatusBar).Text)
    End Sub

End Module
