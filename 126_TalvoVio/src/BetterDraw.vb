' Lets a user pick a curve in an AutoCAD or Civil 3D drawing and works out the span along it that
' later drawing steps use. PromptForEntityEndingEventHandler.GetEntity runs one entity prompt with
' OnPromptForEntityEnding attached. When the pick lands on an external reference, the handler
' copies the nested curve, or a Civil 3D object's base curve, into the current space and swaps the
' prompt's selection for that copy. Both methods share the static selEnt, which the handler fills
' during the prompt and GetEntity returns afterwards. Draw takes a curve and pick points through
' its properties, and GetActualStartingAndEndingPoints turns them into a buffered start and end on
' that curve.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.Civil.DatabaseServices.Styles
Imports System.Collections.Generic
Imports System.Linq

''' <summary>
''' Holds a curve and the points and settings that describe where along it to work; callers set the
''' properties first, then call GetActualStartingAndEndingPoints, which writes ActualStartingPoint
''' and ActualEndingPoint.
''' </summary>
Public Class Draw
#Region "Private Properties"
    ''' <summary>
    ''' Sets which way the buffers move the points: "-" moves the start back and the end forward
    ''' along the curve, any other value moves the start forward and the end back. Both constructors
    ''' set "+", and no method here assigns anything else.
    ''' </summary>
    Private _direction As String
    Private _curveEntity As Autodesk.AutoCAD.DatabaseServices.Curve
    Private _actualStartingPoint As Point3d
    Private _actualEndingPoint As Point3d
    ''' <summary>
    ''' StartPoint and EndPoint are the user's picks; each is used as given only when it lies on
    ''' CurveEntity, otherwise the matching SelectedCurve point is used in its place.
    ''' </summary>
    Private _startPoint As Point3d
    Private _endPoint As Point3d
    Private _selectedCurveStartingPoint As Point3d
    Private _selectedCurveEndingPoint As Point3d
    ''' <summary>
    ''' Buffer distances are measured along the curve; zero or a negative value leaves the matching
    ''' point unbuffered.
    ''' </summary>
    Private _startingPointBufferDistance As Double
    Private _endingPointBufferDistance As Double
    ''' <summary>
    ''' Compared against the literal strings "Increment", "Max Spacing" and "Once"; any other value
    ''' turns off both buffers.
    ''' </summary>
    Private _spacingType As String
    Private _spacingAmount As Double
    Private _angleOrientation As String
    Private _angle As Double
    Private _offset As Double
#End Region

#Region "Public Proeprties"
    Public Property CurveEntity() As Autodesk.AutoCAD.DatabaseServices.Curve
        Get
            Return _curveEntity
        End Get
        Set(ByVal value As Autodesk.AutoCAD.DatabaseServices.Curve)
            _curveEntity = value
        End Set
    End Property

    Public Property ActualStartingPoint() As Point3d
        Get
            Return _actualStartingPoint
        End Get
        Set(ByVal value As Point3d)
            _actualStartingPoint = value
        End Set
    End Property

    Public Property ActualEndingPoint() As Point3d
        Get
            Return _actualEndingPoint
        End Get
        Set(ByVal value As Point3d)
            _actualEndingPoint = value
        End Set
    End Property

    Public Property StartPoint() As Point3d
        Get
            Return _startPoint
        End Get
        Set(ByVal value As Point3d)
            _startPoint = value
        End Set
    End Property

    Public Property EndPoint() As Point3d
        Get
            Return _endPoint
        End Get
        Set(ByVal value As Point3d)
            _endPoint = value
        End Set
    End Property

    Public Property SelectedCurveStartingPoint() As Point3d
        Get
            Return _selectedCurveStartingPoint
        End Get
        Set(ByVal value As Point3d)
            _selectedCurveStartingPoint = value
        End Set
    End Property

    Public Property SelectedCurveEndingPoint() As Point3d
        Get
            Return _selectedCurveEndingPoint
        End Get
        Set(ByVal value As Point3d)
            _selectedCurveEndingPoint = value
        End Set
    End Property

    Public Property StartingPointBufferDistance() As Double
        Get
            Return _startingPointBufferDistance
        End Get
        Set(ByVal value As Double)
            _startingPointBufferDistance = value
        End Set
    End Property

    Public Property EndingPointBufferDistance() As Double
        Get
            Return _endingPointBufferDistance
        End Get
        Set(ByVal value As Double)
            _endingPointBufferDistance = value
        End Set
    End Property

    Public Property SpacingType() As String
        Get
            Return _spacingType
        End Get
        Set(ByVal value As String)
            _spacingType = value
        End Set
    End Property

    Public Property SpacingAmount() As Double
        Get
            Return _spacingAmount
        End Get
        Set(ByVal value As Double)
            _spacingAmount = value
        End Set
    End Property

    Public Property AngleOrientation() As String
        Get
            Return _angleOrientation
        End Get
        Set(ByVal value As String)
            _angleOrientation = value
        End Set
    End Property

    Public Property Angle() As Double
        Get
            Return _angle
        End Get
        Set(ByVal value As Double)
            _angle = value
        End Set
    End Property

    Public Property Offset() As Double
        Get
            Return _offset
        End Get
        Set(ByVal value As Double)
            _offset = value
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Both constructors fix the buffer direction at "+"; the second also presets Offset, which
    ''' nothing in this class reads.
    ''' </summary>
    Public Sub New()
        _direction = "+"
    End Sub

    Public Sub New(ByVal offset As Double)
        _direction = "+"
        _offset = offset
    End Sub

#End Region

#Region "Public Methods"

#Region "Geometry"

    ''' <summary>
    ''' Example with direction "+": if the start pick sits 10 units along the curve with a buffer of
    ''' 2, the start moves to distance 12; if the end pick sits at 50 with a buffer of 3, the end
    ''' moves to 47. Only the actual point fields change; the input properties are left as they
    ''' were.
    ''' </summary>
    Public Sub GetActualStartingAndEndingPoints()

        ' The transaction opens no objects itself. It wraps the curve queries, and Finally commits
        ' it whether or not those queries succeed.
        Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Try

                ' With no curve set, both actual points keep their earlier values. A pick counts
                ' as on the curve only when GetClosestPointTo, without extending the curve,
                ' returns a point equal to it within the default IsEqualTo tolerance.
                If CurveEntity IsNot Nothing Then

                    'Get Starting Point
                    If CurveEntity.GetClosestPointTo(StartPoint, False).IsEqualTo(StartPoint) Then
                        'Entity was chosen
                        _actualStartingPoint = StartPoint
                    Else
                        'Entire Entity will be chosen
                        _actualStartingPoint = SelectedCurveStartingPoint
                    End If

                    If StartingPointBufferDistance > 0 Then
                        ' The start buffer also applies to "Once", while the end buffer below does
                        ' not, so a single placement is shifted off the start but keeps its
                        ' unbuffered end.
                        If SpacingType = "Increment" Or SpacingType = "Max Spacing" Or SpacingType = "Once" Then
                            Dim distance As Double = CurveEntity.GetDistAtPoint(_actualStartingPoint)

                            If _direction = "-" Then
                                distance = distance - StartingPointBufferDistance
                            Else
                                distance = distance + StartingPointBufferDistance
                            End If

                            ' The shifted distance goes straight to GetPointAtDist with no
                            ' clamping, so a buffer that pushes it below zero or past the curve's
                            ' length makes the curve call fail, and the Catch reports that
                            ' failure.
                            _actualStartingPoint = CurveEntity.GetPointAtDist(distance)
                        End If
                    End If

                    'Get Ending Point
                    If CurveEntity.GetClosestPointTo(EndPoint, False).IsEqualTo(EndPoint) Then
                        'Entity was chosen
                        _actualEndingPoint = EndPoint
                    Else
                        'Entire Entity will be chosen
                        _actualEndingPoint = SelectedCurveEndingPoint
                    End If

                    If EndingPointBufferDistance > 0 Then
                        ' Mirrors the start buffer with the signs reversed: with "+" the end is
                        ' pulled back toward the start, for example from 50 to 47 with a buffer of
                        ' 3.
                        If SpacingType = "Increment" Or SpacingType = "Max Spacing" Then
                            Dim distance As Double = CurveEntity.GetDistAtPoint(_actualEndingPoint)

                            If _direction = "-" Then
                                distance = distance + EndingPointBufferDistance
                            Else
                                distance = distance - EndingPointBufferDistance
                            End If

                            _actualEndingPoint = CurveEntity.GetPointAtDist(distance)
                        End If
                    End If
                End If

            Catch ex As System.Exception
                ' Any failure in the curve calls is rethrown as a new exception whose text carries
                ' the original message.
                Throw New System.Exception("Cannot find actual starting and ending points. Error Message: " & ex.Message)
            Finally
                tr.Commit()
            End Try

        End Using
    End Sub


    ''' <summary>
    ''' Compares how far along the curve each pick lies: with the start at 40 and the end at 10 it
    ''' returns "-", and with equal distances or the start before the end it returns "+". Both picks
    ''' must lie on CurveEntity for GetDistAtPoint to accept them.
    ''' </summary>
    Private Function GetDirectionToMoveAlongSelectedObject() As String
        Dim distance As Double = 0.0
        Dim direction As String = "+"

        Dim distanceFromSelectionToStart As Double = CurveEntity.GetDistAtPoint(StartPoint)
        distance = CurveEntity.GetDistAtPoint(EndPoint)

        If distanceFromSelectionToStart > distance Then direction = "-"

        Return direction
    End Function
#End Region

#End Region

End Class

''' <summary>
''' Result of one GetEntity call: the opened object, a message for display, and Remove, which the
''' prompt handler sets when the object is a copy it added to the current space.
''' </summary>
Public Class SelectedEntity

    Public Property Message As String
    Public Property SelectedObject As DBObject
    Public Property Remove As Boolean

End Class

Public Class PromptForEntityEndingEventHandler
    ''' <summary>
    ''' Shared across calls. GetEntity replaces it with a new instance at the start of each prompt
    ''' and the handler writes into that instance, so only one prompt can use it at a time.
    ''' </summary>
    Public Shared selEnt As SelectedEntity = Nothing

    ''' <summary>
    ''' Prompts once for an entity. The handler may swap the pick for a copied curve while the
    ''' prompt is running, and the object is then opened for read in civilTran, which must be active
    ''' for the caller's drawing.
    ''' </summary>
    Public Shared Function GetEntity(ByVal doc As Document, ByVal civilTran As Transaction, ByVal message As String) As SelectedEntity
        selEnt = New SelectedEntity

        Try
            ' Attached only for this prompt and detached in Finally, so the handler reacts to this
            ' pick alone, even when the prompt throws.
            AddHandler doc.Editor.PromptForEntityEnding, AddressOf OnPromptForEntityEnding

            Dim peo As New PromptEntityOptions(vbCrLf & message)

            Dim per As PromptEntityResult = doc.Editor.GetEntity(peo)

            If per.Status = PromptStatus.OK Then
                ' After a substitution per.ObjectId is the id of the copied curve, so the object
                ' opened here is that copy in the host drawing, not the xref block reference.
                selEnt.SelectedObject = civilTran.GetObject(per.ObjectId, OpenMode.ForRead)

                ' In VB, comparing a String to Nothing with = is also true for an empty string, so
                ' a message the handler never set or cleared gets the Object Id text.
                If selEnt.Message = Nothing Or selEnt.Message = String.Empty Then
                    selEnt.Message = "Object Id: " & selEnt.SelectedObject.ObjectId.ToString
                End If
            Else
                ' A cancelled prompt, a failed prompt or any exception returns Nothing rather than
                ' a SelectedEntity, so callers have to test the result.
                message = Nothing
                Return Nothing
            End If

            Return selEnt

        Catch ex As System.Exception
            message = Nothing
            Return Nothing
        Finally
            RemoveHandler doc.Editor.PromptForEntityEnding, AddressOf OnPromptForEntityEnding
        End Try
    End Function

    ''' <summary>
    ''' Runs as the entity prompt finishes and only acts on a successful pick. An xref pick is
    ''' turned into a local copy that replaces the selection; a direct pick only gets a message.
    ''' </summary>
    Public Shared Sub OnPromptForEntityEnding(ByVal sender As Object, ByVal e As PromptForEntityEndingEventArgs)
        If e.Result.Status <> PromptStatus.OK Then
            Exit Sub
        End If

        ' Get the Database of the selected entity
        Dim ed As Editor = sender

        Dim id As ObjectId = e.Result.ObjectId

        ' The database comes from the picked id, so objects are opened in whichever drawing owns
        ' them.
        Dim db As Database = id.Database

        Dim selectedCurve As Autodesk.AutoCAD.DatabaseServices.Curve = Nothing

        ' Let's start a transaction and get our object from the
        ' relevant database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            ' Let's check whether we have an external object or not

            Dim br As BlockReference = TryCast(tr.GetObject(id, OpenMode.ForRead), BlockReference)
            ' Only block references whose block comes from an external reference take the copy
            ' path; an ordinary block reference falls through and nothing is done.
            If br IsNot Nothing Then
                Dim btrId As ObjectId = br.BlockTableRecord
                Dim ed1 As BlockTableRecord = DirectCast(tr.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)
                If ed1 IsNot Nothing AndAlso ed1.IsFromExternalReference Then

                    ' The following pick takes place in the external database
                    ' which we can then convert to objects in the relevant drawing.

                    Dim pneo As New PromptNestedEntityOptions("")
                    ' Repeats the pick at the same point without prompting the user, so the nested
                    ' object under the cursor inside the xref is returned.
                    pneo.NonInteractivePickPoint = e.Result.PickedPoint
                    pneo.UseNonInteractivePickPoint = True

                    Dim res As PromptNestedEntityResult = ed.GetNestedEntity(pneo)
                    If res.Status = PromptStatus.OK Then
                        Try
                            ' Sub-select - this will happen within the xref database
                            Dim idSub As ObjectId = res.ObjectId

                            ' Now let's open the same xref but from the source drawing
                            Dim xDb = ed1.GetXrefDatabase(True)
                            ' The xref database is the working database only while its objects are
                            ' read. It is set back to db after the inner transaction and again in
                            ' Finally, so an exception cannot leave the xref as the working
                            ' database.
                            HostApplicationServices.WorkingDatabase = xDb
                            Using otr As Transaction = xDb.TransactionManager.StartTransaction()
                                Dim dbo As DBObject = otr.GetObject(idSub, OpenMode.ForRead)
                                ' DXF class names that begin with "aecc" are handled as Civil 3D
                                ' objects and reduced to their BaseCurve; an Alignment also puts
                                ' its name in the message.
                                If dbo.Id.ObjectClass.DxfName.ToLower.StartsWith("aecc") Then

                                    If TypeOf otr.GetObject(dbo.Id, OpenMode.ForRead) Is Autodesk.Civil.DatabaseServices.Alignment Then
                                        Dim alignment As Autodesk.Civil.DatabaseServices.Alignment

                                        alignment = TryCast(otr.GetObject(dbo.Id, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Alignment)
                                        If alignment IsNot Nothing Then
                                            selectedCurve = alignment.BaseCurve
                                            selEnt.Message = "Alignment: " & alignment.Name
                                        End If
                                    Else
                                        Dim civ3dEnt As Autodesk.Civil.DatabaseServices.Entity

                                        civ3dEnt = TryCast(otr.GetObject(dbo.Id, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Entity)
                                        If civ3dEnt IsNot Nothing Then
                                            selectedCurve = civ3dEnt.BaseCurve
                                            selEnt.Message = "Object Id: " & dbo.Id.ToString
                                        End If
                                    End If
                                Else
                                    ' A pick on a 3D polyline can return one of its vertices, so
                                    ' the owning polyline is used. Curves are cloned so that an
                                    ' object not owned by the xref database can be appended to the
                                    ' host drawing.
                                    If TypeOf dbo Is PolylineVertex3d Then
                                        Dim curve As Autodesk.AutoCAD.DatabaseServices.Curve
                                        curve = TryCast(otr.GetObject(dbo.OwnerId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Curve)

                                        If curve IsNot Nothing Then
                                            selectedCurve = DirectCast(curve.Clone(), Autodesk.AutoCAD.DatabaseServices.Curve)
                                            selEnt.Message = "Object Id: " & dbo.Id.ToString
                                        End If
                                    Else
                                        Dim curve As Autodesk.AutoCAD.DatabaseServices.Curve
                                        curve = TryCast(otr.GetObject(dbo.Id, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Curve)

                                        If curve IsNot Nothing Then
                                            selectedCurve = DirectCast(curve.Clone(), Autodesk.AutoCAD.DatabaseServices.Curve)
                                            selEnt.Message = "Object Id: " & dbo.Id.ToString
                                        End If
                                    End If
                                End If

                                ' A 3D polyline copy is replaced by whatever
                                ' Pline.CreatePolylineFromPolyline3d returns, and the copy is
                                ' disposed unless that call returned the same object.
                                If TypeOf selectedCurve Is Polyline3d Then
                                    Dim pline3d As Polyline3d

                                    pline3d = TryCast(selectedCurve, Polyline3d)
                                    If pline3d IsNot Nothing Then
                                        selectedCurve = Pline.CreatePolylineFromPolyline3d(pline3d)
                                        If Not ReferenceEquals(selectedCurve, pline3d) Then pline3d.Dispose()
                                    End If
                                End If

                                otr.Commit()
                            End Using
                            HostApplicationServices.WorkingDatabase = db
                            If selectedCurve IsNot Nothing Then
                                ' Add the cloned entity
                                Dim curSpace As BlockTableRecord = DirectCast(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                                ' Leaving here, or through the Else below, skips the final Commit,
                                ' so the outer transaction is rolled back when it is disposed and
                                ' nothing is added to the drawing.
                                If curSpace Is Nothing Then
                                    selectedCurve.Dispose()
                                    Exit Sub
                                End If
                                ' The copy is appended to the current space and registered with
                                ' the transaction, and the graphics flush queues it to be drawn.
                                Dim id2 As ObjectId = curSpace.AppendEntity(selectedCurve)
                                tr.AddNewlyCreatedDBObject(selectedCurve, True)
                                tr.TransactionManager.QueueForGraphicsFlush()
                                ' Set our event handler result to be the drawing's selected entity
                                Dim so As New SelectedObject(id2, SelectionMethod.NonGraphical, IntPtr.Zero)
                                selEnt.Remove = True
                                e.ReplaceSelectedObject(so)
                            Else
                                ' Nothing usable lay under the pick, so the message is cleared and
                                ' GetEntity falls back to the Object Id text for the block
                                ' reference itself.
                                selEnt.Message = String.Empty
                                Exit Sub
                            End If
                        Catch ex As System.Exception
                            ' Errors on the xref path are written to the command line and not
                            ' rethrown, so the prompt still completes and GetEntity keeps working
                            ' with its result.
                            ed.WriteMessage(vbCrLf & "Cannot use the selected xref object. Error Message: " & ex.Message)
                        Finally
                            HostApplicationServices.WorkingDatabase = db
                        End Try
                    End If
                End If
            Else
                'Get Model Space Selected Object
                Dim dbo As DBObject = tr.GetObject(e.Result.ObjectId, OpenMode.ForRead)

                ' For an object picked directly in the drawing, the selection is never replaced;
                ' this branch only sets a message for Civil 3D objects, and other objects leave it
                ' empty for GetEntity's default.
                If dbo.Id.ObjectClass.DxfName.ToLower.StartsWith("aecc") Then
                    If TypeOf tr.GetObject(dbo.Id, OpenMode.ForRead) Is Autodesk.Civil.DatabaseServices.Alignment Then
                        Dim alignment As Autodesk.Civil.DatabaseServices.Alignment

                        alignment = TryCast(tr.GetObject(dbo.Id, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Alignment)
                        If alignment IsNot Nothing Then
                            selectedCurve = alignment.BaseCurve
                            selEnt.Message = "Alignment: " & alignment.Name
                        End If
                    Else
                        Dim civ3dEnt As Autodesk.Aec.DatabaseServices.Entity

                        civ3dEnt = TryCast(tr.GetObject(dbo.Id, OpenMode.ForRead), Autodesk.Aec.DatabaseServices.Entity)
                        If civ3dEnt IsNot Nothing Then
                            selectedCurve = civ3dEnt.BaseCurve
                            selEnt.Message = "Object Id: " & dbo.Id.ToString
                        End If
                    End If
                End If
            End If

            ' Reached on the direct-pick path, on the ordinary block path, and on the xref path
            ' after the copy was appended; commit is what keeps the new entity in the drawing.
            tr.Commit()
        End Using
    End Sub

End Class
