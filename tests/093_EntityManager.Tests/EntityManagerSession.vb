Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports EntityManagerCore

''' <summary>
''' A test's own world: the sample software folder, a projects folder, settings and log folders, and a drawing made for
''' the test; commands typed into acad.exe's dispatch (NEW or OPEN, NETLOAD, then the plug-in's commands).
''' </summary>
Public MustInherit Class EntityManagerSession
    Implements IDisposable

    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "em093-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly Drawing As String
    Protected Output As StringWriter
    Protected Session As AcadSession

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
        moduleMain.LocalAppData = Path.Combine(Dir, "data", moduleMain.AppName)
        Drawing = Path.Combine(Dir, "site.dwg")
        Using db As New Database(True, True)
            Using tr = db.TransactionManager.StartTransaction()
                Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
                ms.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(100, 0, 0)))
                ms.AppendEntity(New Circle(New Point3d(50, 50, 0), Vector3d.ZAxis, 5))
                tr.Commit()
            End Using
            db.SaveAs(Drawing, DwgVersion.Current)
        End Using
    End Sub

    Private Shared Sub ClearPalette()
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

    ''' <summary>A driver that cancels the host's file dialogs (they would wait for a click) and answers message boxes OK.</summary>
    Protected Shared Function Driver() As ModalDriver
        Return New ModalDriver().On(Of Form)(Sub(f)
                                                 If f.GetType().Name = "DialogForm" Then
                                                     f.DialogResult = DialogResult.Cancel
                                                     f.Close()
                                                 End If
                                             End Sub)
    End Function

    ''' <summary>Opens the test's drawing, loads the plug-in and runs the lines.</summary>
    Protected Function Run(ParamArray lines As String()) As String
        Output = New StringWriter()
        Dim all As New List(Of String) From {"OPEN " & Drawing, "NETLOAD " & Plugin}
        all.AddRange(lines)
        Session = New AcadSession(New StringReader(String.Join(vbLf, all)), Output)
        Session.Run()
        Return Output.ToString()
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
End Class
