Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports EntityManagerCore

''' <summary>
''' A test's own world: the sample software folder, a projects folder, settings and log folders, and a drawing made for
''' the test; commands typed into acad.exe's dispatch (OPEN, NETLOAD, then the plug-in's commands).
''' </summary>
Public MustInherit Class EntityManagerSession
    Implements IDisposable

    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "em093-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly Drawing As String
    Protected Output As StringWriter
    Protected Session As AcadSession
    Private ReadOnly Pending As New Queue(Of String)

    Protected Shared ReadOnly Plugin As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EntityManagerCore.dll")
    Protected Shared ReadOnly Software As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "093_EntityManager", "Data"))

    Protected Sub New()
        Directory.CreateDirectory(Dir)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Dir, "data"))
        Environment.SetEnvironmentVariable("PELTELIN2025.C3D.LOCAL", Software)
        Environment.SetEnvironmentVariable("PELTELIN2025.C3D.PROJECTS", Dir)
        ' The palette is built once per process; each test builds its own, as a fresh start does.
        ClearPalette()
        Try
            DeleteSetting(moduleMain.AppName)
        Catch ex As ArgumentException
        End Try
        moduleMain.ShowDatabaseDialog = moduleMain.ShowMe.Maybe
        ' The plug-in's settings (My.Settings) back to their defaults.
        Dim settings = GetType(Main).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing)
        settings.GetType().GetMethod("Reset").Invoke(settings, Nothing)
        AutodeskHost.Display.Highlighted.Clear()
        moduleMain.LocalAppData = Path.Combine(Dir, "data", moduleMain.AppName)
        Drawing = Path.Combine(Dir, "site.dwg")
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
                ms.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(100, 0, 0)))
                ms.AppendEntity(New Circle(New Point3d(50, 50, 0), Vector3d.ZAxis, 5))
                ' A block "SIGN-STOP" with one reference at (200,0): a circle of radius 2 in the block.
                Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                Dim sign As New BlockTableRecord With {.Name = "SIGN-STOP"}
                bt.Add(sign)
                sign.AppendEntity(New Circle(New Point3d(0, 0, 0), Vector3d.ZAxis, 2))
                ms.AppendEntity(New BlockReference(New Point3d(200, 0, 0), sign.ObjectId))
                tr.Commit()
            End Using
            db.SaveAs(Drawing, DwgVersion.Current)
        End Using
    End Sub

    Protected Shared Sub ClearPalette()
        If moduleMain.ps IsNot Nothing AndAlso moduleMain.ps.Window IsNot Nothing Then moduleMain.ps.Window.Dispose()
        moduleMain.frmMain = Nothing
        moduleMain.ps = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ClearPalette()
        Try
            Directory.Delete(Dir, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>A driver that cancels the host's file dialogs (they would wait for a click), answers message boxes and the
    ''' selected-pay-items warning OK.</summary>
    Protected Shared Function Driver(Optional first As Action(Of ModalDriver) = Nothing) As ModalDriver
        ' The first handler that fits a form takes it, so the test's own come before the catch-all.
        Dim d As New ModalDriver()
        If first IsNot Nothing Then first(d)
        Return d.On(Of formWarnSelectedPayitems)(Sub(f) f.Close()).On(Of Form)(Sub(f)
                                                                                   If f.GetType().Name = "DialogForm" Then
                                                                                       f.DialogResult = DialogResult.Cancel
                                                                                       f.Close()
                                                                                   End If
                                                                               End Sub)
    End Function

    ''' <summary>Opens the test's drawing, loads the plug-in and runs the lines (a new session).</summary>
    Protected Function Run(ParamArray lines As String()) As String
        Output = New StringWriter()
        Pending.Clear()
        Session = New AcadSession(Function() If(Pending.Count > 0, Pending.Dequeue(), Nothing), Output)
        Pending.Enqueue("OPEN " & Drawing)
        Pending.Enqueue("NETLOAD " & Plugin)
        Return Type(lines)
    End Function

    ''' <summary>Types more lines into the same session; returns what they printed.</summary>
    Protected Function Type(ParamArray lines As String()) As String
        Dim start = Output.ToString().Length
        For Each l In lines
            Pending.Enqueue(l)
        Next
        Session.Run()
        Return Output.ToString().Substring(start)
    End Function

    ''' <summary>Selects a pay item's row in the palette's list, as a click does.</summary>
    Protected Shared Function PickPayItem(payItem As String) As EntityAttributes
        Dim row = moduleMain.lvPayitems.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = payItem AndAlso TypeOf i.Tag Is EntityAttributes)
        moduleMain.lvPayitems.SelectedItems.Clear()
        ModalDriver.Call(moduleMain.frmMain, "ListView_MouseDown", moduleMain.lvPayitems, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        row.Selected = True
        Return CType(row.Tag, EntityAttributes)
    End Function

    ''' <summary>The handles of the test drawing's entities, in order (line, circle, block reference).</summary>
    Protected Function EntityHandles() As String()
        Return Entities(Drawing).Select(Function(e) e.Handle.ToString()).ToArray()
    End Function

    ''' <summary>The entities of model space in a drawing file, with their xdata.</summary>
    Protected Shared Function Entities(file As String) As Entity()
        Dim db As New Database(False, True)
        db.ReadDwgFile(file, FileOpenMode.OpenForReadAndReadShare, False, Nothing)
        Using tr = db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord)
            Return ms.Cast(Of ObjectId)().Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity)).ToArray()
        End Using
    End Function

    ''' <summary>A control of a form or of the palette by name (the designer's WithEvents members are properties).</summary>
    Protected Shared Function Member(Of T)(target As Object, name As String) As T
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
        Dim p = target.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return CType(p.GetValue(target), T)
        Return ModalDriver.Field(Of T)(target, name)
    End Function

    ''' <summary>An entity's xdata as code:value items joined by "|".</summary>
    Protected Shared Function XdataText(e As Entity) As String
        Return If(e.XData Is Nothing, "", String.Join("|", e.XData.AsArray().Select(Function(v) v.TypeCode & ":" & Convert.ToString(v.Value))))
    End Function
End Class
