Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' A test that runs only in the child process TempHomeRun starts, where HOME is a temporary folder
''' so the editor's registry settings (Mono keeps them under HOME) touch no real user's.
''' </summary>
Public Class ChildFactAttribute
    Inherits FactAttribute

    Public Sub New()
        If Environment.GetEnvironmentVariable("EMX159_CHILD") <> "1" Then Skip = "runs in TempHomeRun's child process with a temporary HOME"
    End Sub

End Class

''' <summary>
''' Reaches the editor's form members and module routines the way its menus do, and answers modal
''' dialogs from a timer running in the dialog's own message loop.
''' </summary>
Friend Module Ui

    Private Const Any As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    Friend Function PartFolder() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(d.FullName, "159_PayItemEMXEditorCore"))
            d = d.Parent
        Loop
        Return Path.Combine(d.FullName, "159_PayItemEMXEditorCore")
    End Function

    ''' <summary>
    ''' A fresh copy of the part's sample database, in the temporary HOME.
    ''' </summary>
    Friend Function SampleCopy() As String
        Dim fn As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "emx159_" & Guid.NewGuid.ToString("N") & ".xml")
        File.Copy(Path.Combine(PartFolder(), "Data", "PayItemDatabase.xml"), fn)
        Return fn
    End Function

    Friend Function Member(Of T)(target As Object, name As String) As T
        Dim p As PropertyInfo = target.GetType().GetProperty(name, Any)
        If p IsNot Nothing Then Return CType(p.GetValue(target), T)
        Return CType(target.GetType().GetField(name, Any).GetValue(target), T)
    End Function

    Friend Function Invoke(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Any).Invoke(target, args)
    End Function

    Friend Function Click(target As Object, handler As String) As Object
        Return Invoke(target, handler, target, EventArgs.Empty)
    End Function

    Private Function EditorModule(name As String) As Type
        Return GetType(PayItemEMXEditorCore.formMain).Assembly.GetType("PayItemEMXEditorCore." & name)
    End Function

    Friend Function ModuleCall(moduleName As String, name As String, ParamArray args() As Object) As Object
        Return EditorModule(moduleName).GetMethod(name, Any).Invoke(Nothing, args)
    End Function

    Friend Function ModuleValue(Of T)(moduleName As String, name As String) As T
        Return CType(EditorModule(moduleName).GetField(name, Any).GetValue(Nothing), T)
    End Function

    ''' <summary>
    ''' Runs act on the first visible open form that fits, then closes it if act left it open.
    ''' </summary>
    Friend Function WhenShown(fits As Func(Of Form, Boolean), act As Action(Of Form)) As Timer
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick,
            Sub()
                For Each open As Form In Application.OpenForms
                    If open.Visible AndAlso fits(open) Then
                        tm.Stop()
                        Try
                            act(open)
                        Finally
                            If open.Visible AndAlso open.Modal AndAlso open.DialogResult = DialogResult.None Then open.Close()
                        End Try
                        Exit For
                    End If
                Next
            End Sub
        tm.Start()
        Return tm
    End Function

    Friend Function WhenShown(Of F As Form)(act As Action(Of F)) As Timer
        Return WhenShown(Function(open) TypeOf open Is F, Sub(open) act(CType(open, F)))
    End Function

    ''' <summary>
    ''' Answers the next message box with the button whose text holds answer, and reports its text.
    ''' </summary>
    Friend Function AnswerMessageBox(answer As String, Optional seen As List(Of String) = Nothing, Optional afterSeen As Integer = -1) As Timer
        Return WhenShown(Function(open) open.GetType().Name.Contains("MessageBox") AndAlso (afterSeen < 0 OrElse seen.Count = afterSeen),
                  Sub(box)
                      If seen IsNot Nothing Then seen.Add(String.Join(" ", AllText(box)))
                      For Each b In AllControls(box).OfType(Of Button)()
                          If b.Text.Replace("&", "") = answer Then
                              b.PerformClick()
                              Exit For
                          End If
                      Next
                  End Sub)
    End Function

    Private Function AllControls(c As Control) As IEnumerable(Of Control)
        Dim all As New List(Of Control)
        For Each child As Control In c.Controls
            all.Add(child)
            all.AddRange(AllControls(child))
        Next
        Return all
    End Function

    Private Function AllText(box As Form) As IEnumerable(Of String)
        Dim texts As New List(Of String) From {box.Text}
        Dim f As FieldInfo = box.GetType().GetField("msgbox_text", Any)
        If f IsNot Nothing Then texts.Add(CStr(f.GetValue(box)))
        Return texts
    End Function

    Friend Function OpenMain() As PayItemEMXEditorCore.formMain
        Dim frm As New PayItemEMXEditorCore.formMain
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    Friend Function FindNode(nodes As TreeNodeCollection, text As String) As TreeNode
        For Each n As TreeNode In nodes
            If n.Text = text Then Return n
            Dim c As TreeNode = FindNode(n.Nodes, text)
            If c IsNot Nothing Then Return c
        Next
        Return Nothing
    End Function

End Module
