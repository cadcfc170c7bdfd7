Imports System.IO
Imports System.Windows.Forms
Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports C3DQCInspectorCore

''' <summary>
''' Runs acad's session in the installed domain: loads the plug-in, makes drawings, runs commands
''' and hands back plain values.
''' </summary>
Public Class Runner
    Inherits MarshalByRefObject

    Private session As AcadSession
    Private ReadOnly log As New StringWriter
    Private ReadOnly input As New Queue(Of String)
    Public Messages As New List(Of String)

    Public Sub Start(ByVal plugin As String)
        session = New AcadSession(Function() If(input.Count > 0, input.Dequeue(), Nothing), log)
        ' The host has a drawing open when a plug-in loads.
        session.Execute("NEW")
        session.Execute("NETLOAD " & plugin)
    End Sub

    Public Sub Quit()
        session.Quit()
    End Sub

    Public ReadOnly Property Output As String
        Get
            Return log.ToString
        End Get
    End Property

    ''' <summary>
    ''' A drawing of five checked entities: a by-layer line on RoadCL, a red one on RoadCL (colour
    ''' error: the layer wants by-layer colour), a line on Junk (no standard layer), a dashed line on
    ''' RoadEOP (only its colour must be by layer), and an insert of block B1 holding a line on Junk
    ''' (block sub-object error). Returns the ids of the lines in that order.
    ''' </summary>
    Public Function MakeDrawing(ByVal path As String) As String()
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        Dim db As New Database(True, False)
        Dim ids As New List(Of String)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim lt As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
            For Each n As String In {"RoadCL", "RoadEOP", "Junk"}
                Dim rec As New LayerTableRecord With {.Name = n}
                lt.Add(rec)
                tr.AddNewlyCreatedDBObject(rec, True)
            Next
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
            Dim blk As New BlockTableRecord With {.Name = "B1"}
            bt.Add(blk)
            tr.AddNewlyCreatedDBObject(blk, True)
            Dim inner As New Line(New Point3d(0, 0, 0), New Point3d(1, 0, 0)) With {.Layer = "Junk"}
            blk.AppendEntity(inner)
            tr.AddNewlyCreatedDBObject(inner, True)

            Dim ms As BlockTableRecord = tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite)
            Dim lines() As Line = {
                New Line(New Point3d(0, 0, 0), New Point3d(10, 0, 0)) With {.Layer = "RoadCL"},
                New Line(New Point3d(0, 5, 0), New Point3d(10, 5, 0)) With {.Layer = "RoadCL", .Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 1)},
                New Line(New Point3d(100, 100, 0), New Point3d(140, 110, 0)) With {.Layer = "Junk"},
                New Line(New Point3d(0, 20, 0), New Point3d(10, 20, 0)) With {.Layer = "RoadEOP", .Linetype = "DASHED"}}
            For Each l As Line In lines
                ms.AppendEntity(l)
                tr.AddNewlyCreatedDBObject(l, True)
                ids.Add(l.Handle.ToString)
            Next
            Dim ins As New BlockReference(New Point3d(50, 50, 0), blk.ObjectId) With {.Layer = "RoadCL"}
            ms.AppendEntity(ins)
            tr.AddNewlyCreatedDBObject(ins, True)
            tr.Commit()
        End Using
        db.SaveAs(path, DwgVersion.Current)
        Return ids.ToArray
    End Function

    ''' <summary>Runs a command line with further input lines for its prompts; returns what it printed.</summary>
    Public Function Run(ByVal line As String, ParamArray answers() As String) As String
        For Each a As String In answers
            input.Enqueue(a)
        Next
        Dim before As Integer = log.ToString.Length
        Using driver As New ModalDriver
            session.Execute(line)
            Messages.AddRange(driver.Messages)
        End Using
        Return log.ToString.Substring(before)
    End Function

    Public ReadOnly Property LastError As String
        Get
            Return If(session.LastError Is Nothing, Nothing, session.LastError.GetType.Name & ": " & session.LastError.Message)
        End Get
    End Property

    ''' <summary>A form's control: Visual Basic keeps WithEvents fields as properties.</summary>
    Private Shared Function Member(Of T)(ByVal target As Object, ByVal name As String) As T
        Dim p As Reflection.PropertyInfo = target.GetType.GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
        If p IsNot Nothing Then Return CType(p.GetValue(target), T)
        Return ModalDriver.Field(Of T)(target, name)
    End Function

    ' ---- the results grid (frmDataGridView), opened modeless by QCQuick ----

    Private Function Grid() As Form
        For Each f As Form In Application.OpenForms
            If TypeOf f Is frmDataGridView Then Return f
        Next
        Return Nothing
    End Function

    Private Function Rows() As DataGridView
        Return Member(Of DataGridView)(Grid(), "DataGridView1")
    End Function

    ''' <summary>Each grid row as "layout|type|layer|colour|weight|linetype|actual layer".</summary>
    Public Function GridRows() As String()
        If Grid() Is Nothing Then Return Nothing
        Return Rows().Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", {0, 1, 2, 3, 4, 5, 8}.Select(Function(i) CStr(r.Cells(i).Value)))).ToArray
    End Function

    Public Function GridLabel(ByVal name As String) As String
        Return Member(Of Label)(Grid(), name).Text
    End Function

    Private Sub SelectRow(ByVal index As Integer)
        Dim g As DataGridView = Rows()
        g.ClearSelection()
        g.CurrentCell = g.Rows(index).Cells(0)
        g.Rows(index).Selected = True
    End Sub

    ''' <summary>Selects a row and clicks a menu item handler of the grid, answering the dialogs it opens.</summary>
    Public Sub GridMenu(ByVal row As Integer, ByVal handler As String, Optional ByVal layerItem As String = Nothing, Optional ByVal exceptionName As String = Nothing)
        SelectRow(row)
        Using driver As New ModalDriver
            driver.On(Of dlgLayers)(Sub(d)
                                        For Each item As Object In Member(Of ComboBox)(d, "cmbxLayerSelector").Items
                                            If CStr(item).StartsWith(layerItem & " ") Then Member(Of ComboBox)(d, "cmbxLayerSelector").SelectedItem = item
                                        Next
                                        ModalDriver.Call(d, "OK_Button_Click", d, EventArgs.Empty)
                                    End Sub)
            driver.On(Of frmException)(Sub(d)
                                           Member(Of TextBox)(d, "txtExceptionName").Text = exceptionName
                                           Member(Of TextBox)(d, "txtExceptionDescription").Text = "Allowed " & exceptionName
                                           ModalDriver.Call(d, "OK_Button_Click", d, EventArgs.Empty)
                                       End Sub)
            ModalDriver.Call(Grid(), handler, Grid(), EventArgs.Empty)
            Messages.AddRange(driver.Messages)
        End Using
    End Sub

    Public Sub CloseGrid()
        Dim g As Form = Grid()
        If g IsNot Nothing Then ModalDriver.Call(g, "btnCancel_Click", g, EventArgs.Empty)
    End Sub

    ''' <summary>Layer, colour, line type of the entity with that handle in the active drawing.</summary>
    Public Function EntityState(ByVal hex As String) As String
        Dim db As Database = session.ActiveDocument.Database
        Dim e As Entity = CType(db.GetObjectId(False, Autodesk.AutoCAD.DatabaseServices.Handle.Parse(hex), 0).GetObject(OpenMode.ForRead), Entity)
        Return e.Layer & "|" & e.Color.ToString & "|" & e.Linetype
    End Function

    Public Function CurrentViewCenter() As String
        Dim v As ViewTableRecord = session.ActiveDocument.Editor.GetCurrentView()
        Return v.CenterPoint.X.ToString(Globalization.CultureInfo.InvariantCulture) & "," & v.CenterPoint.Y.ToString(Globalization.CultureInfo.InvariantCulture) & " " & v.Width.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ' ---- the project and batch pickers ----

    ''' <summary>QCProject on a folder; with cancel, Cancel is clicked on the progress form as soon as it shows.</summary>
    Public Function QCProject(ByVal folder As String, Optional ByVal cancel As Boolean = False) As String
        Dim before As Integer = log.ToString.Length
        Using driver As New ModalDriver
            driver.On(Of frmSelectProject)(Sub(f)
                                               f.selectedFolder = folder
                                               ModalDriver.Call(f, "btnOK_Click", f, EventArgs.Empty)
                                           End Sub)
            If cancel Then driver.On(Of frmProgress)(Sub(f) ModalDriver.Call(f, "btnCancel_Click", f, EventArgs.Empty))
            session.Execute("QCProject")
            Messages.AddRange(driver.Messages)
        End Using
        Return log.ToString.Substring(before)
    End Function

    ''' <summary>QCBatch on a folder: Update List, Add All, a report name, detailed or not, OK.</summary>
    Public Function QCBatch(ByVal folder As String, ByVal report As String, ByVal detailed As Boolean) As String
        Dim before As Integer = log.ToString.Length
        Using driver As New ModalDriver
            driver.On(Of frmFolderPicker)(Sub(f)
                                              Member(Of TextBox)(f, "txtFolder").Text = folder
                                              ModalDriver.Call(f, "btnUpdateList_Click", f, EventArgs.Empty)
                                              ModalDriver.Call(f, "btnAddAllFiles_Click", f, EventArgs.Empty)
                                              Member(Of TextBox)(f, "txtReportName").Text = report
                                              Member(Of CheckBox)(f, "cbDetailedReport").Checked = detailed
                                              ModalDriver.Call(f, "OK_Button_Click", f, EventArgs.Empty)
                                          End Sub)
            session.Execute("QCBatch")
            Messages.AddRange(driver.Messages)
        End Using
        Return log.ToString.Substring(before)
    End Function
End Class
