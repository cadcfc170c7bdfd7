Imports System.IO
Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tool netloaded into acad.exe's dispatch on a new drawing: its three commands. The window (WPF) can't be made
''' under Mono, which has no WPF.
''' </summary>
Public Class PavementMarkingToolCoreTests
    Implements IDisposable

    Private Shared ReadOnly Property Plugin As String
        Get
            ' The plug-in is looked for beside the test assembly, in the output folder.
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PavementMarkingToolCore.dll")
        End Get
    End Property

    Private ReadOnly input As New Queue(Of String)
    Private ReadOnly output As New StringWriter()
    Private ReadOnly session As AcadSession

    Public Sub New()
        ' Each prompt dequeues one queued answer and reads Nothing once the queue is empty.
        session = New AcadSession(Function() If(input.Count > 0, input.Dequeue(), Nothing), output)
        session.Execute("netload " & Plugin)
        session.Execute("new")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        session.Quit()
        ' Commands can leave WinForms forms open. The list is copied with ToList first, because
        ' closing a form removes it from OpenForms during the loop.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
            form.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Queues the answers for the command's prompts, in order, before running it.
    ''' </summary>
    Private Function Run(command As String, ParamArray answers As String()) As String
        For Each a In answers
            input.Enqueue(a)
        Next
        ' The output length before the command marks where this command's text begins, so earlier
        ' output is cut off.
        Dim start As Integer = output.ToString().Length
        session.Execute(command)
        Return output.ToString().Substring(start)
    End Function

    ''' <summary>
    ''' With XData, the application name is registered first, because AutoCAD rejects XData whose
    ''' 1001 group names an unregistered application. The record is added without checking, and each
    ''' test calls this at most once.
    ''' </summary>
    Private Function AddLine(Optional xdata As ResultBuffer = Nothing) As String
        Dim db As Database = session.ActiveDocument.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            If xdata IsNot Nothing Then
                Dim apps As RegAppTable = CType(tr.GetObject(db.RegAppTableId, OpenMode.ForWrite), RegAppTable)
                Dim app As New RegAppTableRecord With {.Name = "ZalroRa"}
                apps.Add(app)
                tr.AddNewlyCreatedDBObject(app, True)
            End If
            Dim ms As BlockTableRecord = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
            Dim line As New Line(New Point3d(0, 0, 0), New Point3d(10, 0, 0))
            ms.AppendEntity(line)
            tr.AddNewlyCreatedDBObject(line, True)
            ' XData is set after the line is in the database, while it is still open in the
            ' transaction.
            If xdata IsNot Nothing Then line.XData = xdata
            tr.Commit()
            ' The handle string is the answer to GetXD's entity prompt.
            Return line.Handle.ToString()
        End Using
    End Function

    <Fact>
    Public Sub GetXD_ListsEachTypedValueOfThePickedEntity()
        Dim handle As String = AddLine(New ResultBuffer(
            New TypedValue(DxfCode.ExtendedDataRegAppName, "ZalroRa"),
            New TypedValue(DxfCode.ExtendedDataAsciiString, "PayItem=0711 11 123")))
        ' The handle is dequeued as the answer when GetXD asks for an entity.
        Dim text As String = Run("GetXD", handle)
        ' Code 1001 is the XData application name and 1000 an ASCII string; each value is listed
        ' with its index.
        Assert.Contains("TypedValue 0 - type: 1001, value: ZalroRa", text)
        Assert.Contains("TypedValue 1 - type: 1000, value: PayItem=0711 11 123", text)
    End Sub

    <Fact>
    Public Sub GetXD_OnAnEntityWithoutXData_SaysSo()
        Dim text As String = Run("GetXD", AddLine())
        Assert.Contains("Entity does not hav XData attached.", text)
    End Sub

    <Fact>
    Public Sub PavementMarkingCore_ShowsTheWelcomeBoxWithTheIcon()
        Dim title As String = Nothing, body As String = Nothing, hasIcon As Boolean = False
        ' The driver hands the box to the handler, which reads the title, label and icon and then
        ' closes it so the command can finish.
        Using driver As New ModalDriver()
            driver.On(Of Form)(Sub(f)
                                   title = f.Text
                                   body = f.Controls("labelText").Text
                                   hasIcon = CType(f.Controls("pictureIcon"), PictureBox).Image IsNot Nothing
                                   f.Close()
                               End Sub)
            Run("PavementMarkingCore")
        End Using
        Assert.Equal("Pavement Marking Tool Core", title)
        Assert.StartsWith("Welcome!", body)
        Assert.True(hasIcon)
    End Sub

    <Fact>
    Public Sub PavMrkTool_IsRegistered_AndLeavesTheToolFreeWhenTheWindowCantOpen()
        ' Command names are listed in upper case, so the check uses PAVMRKTOOL.
        Assert.Contains("PAVMRKTOOL", session.CommandNames)
        Run("PavMrkTool")
        ' The window can't be made here, and the running flag must still end up False.
        Assert.False(PavementMarkingToolCore.Commands.IsWindowRunning)
    End Sub
End Class
