' Turns the closed area around a point the user picks into a solid, associative hatch in model
' space. The constructors or properties set the options first: whether islands are traced, which
' layer the hatch goes on, and optional extended data. CreateShape then reads those options. It
' traces the boundary, adds the traced curves to model space, builds one hatch loop per curve,
' attaches the data and commits everything in one transaction. The hatch's ObjectId is left in
' ShapeID. AddRegAppTableRecord registers the application name used for the extended data before
' that data is written.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports System.Math
Public Class DrawShape

    ''' <summary>
    ''' Copied onto the hatch as extended data when not Nothing; with Nothing the hatch is committed
    ''' without data.
    ''' </summary>
    Private _shapePayItemData As ResultBuffer
    ''' <summary>
    ''' Passed to TraceBoundary; when True, inner islands come back as extra curves and become extra
    ''' hatch loops.
    ''' </summary>
    Private _detectIslands As Boolean
    ''' <summary>
    ''' Set only by CreateShape once the hatch is appended, so it stays Null until then.
    ''' </summary>
    Private _shapeID As ObjectId
    ''' <summary>
    ''' Applied only when a layer of this name already exists in the drawing.
    ''' </summary>
    Private _shapeLayer As String


    Public Property ShapePayItemData() As ResultBuffer
        Get
            Return _shapePayItemData
        End Get
        Set(v As ResultBuffer)
            _shapePayItemData = v
        End Set
    End Property

    Public Property DetectIslands() As Boolean
        Get
            Return _detectIslands
        End Get
        Set(v As Boolean)
            _detectIslands = v
        End Set
    End Property

    Public ReadOnly Property ShapeID() As ObjectId
        Get
            Return _shapeID
        End Get

    End Property

    Public Property ShapeLayer() As String
        Get
            Return _shapeLayer
        End Get
        Set(v As String)
            _shapeLayer = v
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(includeIslands As Boolean)
        Me.DetectIslands = includeIslands
    End Sub

    Public Sub New(layer As String, includeIsland As Boolean)
        Me.ShapeLayer = layer
        Me.DetectIslands = includeIsland
    End Sub

    Public Sub New(payItem As ResultBuffer, includeIslands As Boolean)
        Me.ShapePayItemData = payItem
        Me.DetectIslands = includeIslands
    End Sub

    Public Sub New(layer As String, payItem As ResultBuffer, includeIslands As Boolean)
        Me.ShapeLayer = layer
        Me.ShapePayItemData = payItem
        Me.DetectIslands = includeIslands
    End Sub

#Region "Commands - Create Shape"
    ''' <summary>
    ''' Each stage rethrows with its own prefix. Because the throw happens inside the Using, the
    ''' transaction is disposed without a commit, and none of the traced curves, the hatch or the
    ''' data are kept.
    ''' </summary>
    Public Sub CreateShape()
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database
        Dim blkTable As BlockTable = Nothing
        Dim blkTableRecord As BlockTableRecord = Nothing

        Dim ppr As PromptPointResult = ed.GetPoint(vbCrLf & "Select a point in a shape: ")
        ed.WriteMessage(vbCrLf)
        ' A cancelled or failed pick ends the command before the document is locked or anything is
        ' opened.
        If ppr.Status <> PromptStatus.OK Then Return

        ' The document lock lets the database be changed even when this runs outside a command,
        ' such as from a modeless window.
        Using Core.Application.DocumentManager.MdiActiveDocument.LockDocument
            Dim CurveCollection As DBObjectCollection = Nothing
            Dim ObjIdCollection As ObjectIdCollection = Nothing

            Using trans As Transaction = db.TransactionManager.StartTransaction()
                blkTable = DirectCast(trans.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                ' Model space is opened for write because both the traced curves and the hatch are
                ' appended to it.
                blkTableRecord = DirectCast(trans.GetObject(blkTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

                Try

                    CurveCollection = ed.TraceBoundary(ppr.Value, Me.DetectIslands)
                    ' An empty result means no closed area was found. The throw is caught just
                    ' below, so the caller sees "Error validating shape." followed by "No shape
                    ' found".
                    If CurveCollection.Count = 0 Then
                        Throw New System.Exception("No shape found")
                    Else
                        ObjIdCollection = New ObjectIdCollection

                        For Each objCurve As Entity In CurveCollection
                            ' Each traced curve is added to the drawing and its new ObjectId is
                            ' kept, since the hatch loops below are built from these IDs.
                            ObjIdCollection.Add(blkTableRecord.AppendEntity(objCurve))
                            trans.AddNewlyCreatedDBObject(objCurve, True)
                        Next

                    End If

                Catch ex As System.Exception
                    Throw New System.Exception("Error validating shape. " & vbCrLf & vbCrLf & "Error message: " & ex.Message)
                End Try


                Try
                    'create the hatch
                    Dim hatch As New Hatch
                    hatch.SetHatchPattern(HatchPatternType.PreDefined, "SOLID")
                    ' The hatch is appended before Associative is set and before its loops are
                    ' added, so it already lives in the database and already has the ObjectId kept
                    ' in ShapeID.
                    Me._shapeID = blkTableRecord.AppendEntity(hatch)
                    hatch.Associative = True

                    'Give the hatch the specified layer
                    If Not Me.ShapeLayer = String.Empty Then
                        'check to see if the layer exists
                        Dim layerTable As LayerTable = DirectCast(trans.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
                        ' A missing layer is not created; the hatch keeps its current layer. An
                        ' unset ShapeLayer skips this block too, because in Visual Basic Nothing
                        ' compares equal to String.Empty.
                        If layerTable.Has(Me.ShapeLayer) Then
                            hatch.Layer = Me.ShapeLayer
                        End If
                    End If

                    ' Every curve becomes its own loop, so an outer boundary plus one island curve
                    ' gives two loops.
                    For Each item As Object In ObjIdCollection
                        Dim curveId As ObjectId = CType(item, ObjectId)
                        Dim objectIdCol As New ObjectIdCollection
                        objectIdCol.Add(curveId)
                        hatch.AppendLoop(HatchLoopTypes.Default, objectIdCol)
                    Next
                    ' The fill is evaluated only after all loops are attached.
                    hatch.EvaluateHatch(True)

                    trans.AddNewlyCreatedDBObject(hatch, True)

                Catch ex As System.Exception
                    Throw New System.Exception("Error creating hatch. " & vbCrLf & vbCrLf & "Error message: " & ex.Message)
                End Try


                If Not Me.ShapePayItemData Is Nothing Then
                    Try
                        'add payitem data here
                        'Get the object with the ID just added
                        Dim shape As DBObject = trans.GetObject(Me.ShapeID, OpenMode.ForWrite)

                        ' Register the application name
                        AddRegAppTableRecord("PELTELIN")

                        ' XData is accepted only for registered application names, so the name is
                        ' registered just before the buffer is assigned.
                        shape.XData = Me.ShapePayItemData()
                    Catch ex As System.Exception
                        Throw New System.Exception("Error adding payitem data. " & vbCrLf & vbCrLf & "Error message: " & ex.Message)
                    End Try
                End If

                'finally commit the transaction and dispose it
                trans.Commit()
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Runs its own transaction from the document's transaction manager. When called from
    ''' CreateShape, it is nested inside that transaction. An existing name leaves the table
    ''' untouched, so repeated calls add nothing.
    ''' </summary>
    Private Shared Sub AddRegAppTableRecord(ByVal regAppName As String)
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database
        Using trans As Transaction = doc.TransactionManager.StartTransaction()
            Try
                ' Open the Registered Application table for read
                Dim regTable As RegAppTable = DirectCast(trans.GetObject(db.RegAppTableId, OpenMode.ForRead, False), RegAppTable)

                If (Not regTable.Has(regAppName)) Then

                    ' The table is upgraded to write only when a record actually has to be added.
                    regTable.UpgradeOpen()

                    ' Create our new app table record
                    Dim regAppTblRec As RegAppTableRecord = New RegAppTableRecord()
                    regAppTblRec.Name = regAppName

                    ' Add the new RegAppTableRecord to the RegAppTable
                    regTable.Add(regAppTblRec)
                    trans.AddNewlyCreatedDBObject(regAppTblRec, True)

                End If
                trans.Commit()
            Catch ex As System.Exception
                Throw New System.Exception("Error registering application. " & vbCrLf & vbCrLf & "Error message: " & ex.Message)
            End Try
        End Using

    End Sub

#End Region

End Class
