Imports System.IO
Imports System.Reflection

''' <summary>
''' Reaches the editor's form members and module routines the way its menus do, and closes modal
''' dialogs from a timer running in the dialog's own message loop.
''' </summary>
Friend Module Ui

    Private Const Any As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    ''' <summary>
    ''' A copy of the part's sample data under a temporary software folder, named by the
    ''' environment variable the default PELTELINSoftwareFolder setting reads. Set before the
    ''' editor's module is first touched.
    ''' </summary>
    Friend ReadOnly SoftwareFolder As String = MakeSoftwareFolder()

    Private Function MakeSoftwareFolder() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "aec177_" & Guid.NewGuid.ToString("N"))
        Dim data As String = Path.Combine(root, "Data", "Pay Item Data")
        Directory.CreateDirectory(data)
        Dim src As String = Path.Combine(PartFolder(), "Data", "Pay Item Data")
        For Each f As String In Directory.GetFiles(src)
            File.Copy(f, Path.Combine(data, Path.GetFileName(f)))
        Next
        Environment.SetEnvironmentVariable("PELTELIN2016.C3D.SERVER", root)
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Directory.Delete(root, True)
        Return root
    End Function

    Friend Function PartFolder() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(d.FullName, "177_PayItemAECEditor"))
            d = d.Parent
        Loop
        Return Path.Combine(d.FullName, "177_PayItemAECEditor")
    End Function

    Friend ReadOnly Property DataFile(name As String) As String
        Get
            Return Path.Combine(SoftwareFolder, "Data", "Pay Item Data", name)
        End Get
    End Property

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

    Friend Function ModuleCall(name As String, ParamArray args() As Object) As Object
        Dim m As Type = GetType(PayItemAECEditor.formMain).Assembly.GetType("PayItemAECEditor.moduleMain")
        Return m.GetMethod(name, Any).Invoke(Nothing, args)
    End Function

    Friend Function ModuleValue(Of T)(moduleName As String, name As String) As T
        Dim m As Type = GetType(PayItemAECEditor.formMain).Assembly.GetType("PayItemAECEditor." & moduleName)
        Return CType(m.GetField(name, Any).GetValue(Nothing), T)
    End Function

    ''' <summary>
    ''' Runs act on the first open form of type F once it shows, then closes it if act left it open.
    ''' </summary>
    Friend Sub WhenShown(Of F As Form)(act As Action(Of F))
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick,
            Sub()
                For Each open As Form In Application.OpenForms
                    If TypeOf open Is F AndAlso open.Visible Then
                        tm.Stop()
                        Try
                            act(CType(open, F))
                        Finally
                            If open.Visible Then open.Close()
                        End Try
                        Exit For
                    End If
                Next
            End Sub
        tm.Start()
    End Sub

    Friend Function OpenMain() As PayItemAECEditor.formMain
        Dim unused As String = SoftwareFolder
        Dim frm As New PayItemAECEditor.formMain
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
