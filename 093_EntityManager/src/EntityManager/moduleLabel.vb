' Places multileader text labels on drawing objects, such as hatches. Each label shows the
' object's handle and can also show its area. PlaceMTextLabel walks a set of object ids under one
' document lock and opens a separate transaction for each id. For each id it reads the handle and
' area by reflection and finds the center of the geometric extents. It then builds the label text
' from LabelSettings and lets the user drag an MLeaderJig from that center to place the text. Only
' a drag that finishes with OK appends the multileader to model space and commits that object's
' transaction.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports PELTELIN.CADD.Civil3D.Properties
Imports PELTELIN.CADD.Standards

Namespace EntityManager
Module moduleLabel
    ''' <summary>
    ''' Object labelled by PlaceHatchLabel.
    ''' </summary>
    Public HatchObjectID As ObjectId
    Dim frmLabel As formLabel
    ''' <summary>
    ''' Shared by every pass of the loop in PlaceMTextLabel and overwritten for each id, so it only
    ''' ever holds the center of the object being processed.
    ''' </summary>
    Dim AreaCenter As Point3d
    Dim CircleRadius As Double

    Sub ProcessLabelEntity()
        Try
            ' A new form is created on every call and stored in the module field, replacing the
            ' previous reference; it is shown modeless and owned by frmMain.
            frmLabel = New formLabel
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmMain, frmLabel)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Sub PlaceHatchLabel()
        PlaceMTextLabel(HatchObjectID)
    End Sub

    Sub PlaceMTextLabel(ByVal id As ObjectId)
        PlaceMTextLabel(New ObjectId() {id}, Nothing)
    End Sub

    ''' <summary>
    ''' hNames lists handles to skip, and Nothing means no object is skipped. Each id gets its own
    ''' transaction inside a try block, so an exception on one object is logged, that transaction is
    ''' disposed without a commit, and the loop moves on to the next id.
    ''' </summary>
    Sub PlaceMTextLabel(ByVal ids As ObjectId(), ByVal hNames As List(Of String))
        Dim Label As String
        Dim IDStr As String
        Dim AreaStr As String
        Dim propertyValue As Object = Nothing
        Dim wasLabelProcessed As Boolean = False

        Try
            Using locDoc As DocumentLock = doc.LockDocument()
                For Each id As ObjectId In ids
                    Using tr1 As Transaction = doc.TransactionManager.StartTransaction()
                        Try
                            Dim dbObject As DBObject = tr1.GetObject(id, OpenMode.ForRead)
                            ' Create new Hatch properties
                            Dim tmpProperties As EntityAttributes = New EntityAttributes(True)
                            ' Properties are first filled from the object's XData; Handle and Area
                            ' are then overwritten with the live values read by reflection.
                            Dim thisProperty As Properties = New Properties(tmpProperties.LoadAttributesFromXData(dbObject.XData, ""))
                            ' An object whose Handle property cannot be read is passed over
                            ' without a label.
                            If HasProperty(dbObject, "Handle", propertyValue) Then
                                thisProperty.Handle = propertyValue.ToString
                                If hNames Is Nothing OrElse Not hNames.Contains(thisProperty.Handle) Then
                                    AreaCenter = getEntityCenterPoint(tr1, dbObject)
                                    ' The origin is what getEntityCenterPoint returns when it
                                    ' finds no usable extents, so it serves as the skip signal. An
                                    ' object whose extents are truly centered on 0,0 is skipped as
                                    ' well.
                                    If AreaCenter.Equals(New Point3d(0, 0, 0)) Then Continue For
                                    If HasProperty(dbObject, "Area", propertyValue) Then thisProperty.Area = propertyValue.ToString
                                    ' Build the ID string
                                    IDStr = Trim(Trim(LabelSettings.IDPrefix) & " " & thisProperty.Handle)

                                    Dim ml As MLeaderJig
                                    Dim readoutStr As String
                                    ' Rev 2.0.0.0 Begin
                                    ' Build area string properly handling and scaling to user specified units
                                    ' Build the area string
                                    If LabelSettings.DrawAreaText = True AndAlso CDbl(thisProperty.Area) > 0 Then
                                        Dim areaVal As Double = Val(thisProperty.Area)
                                        ' With feet drawing units, for example, an area of 4500
                                        ' and a SquareYard readout give 4500 / 9 = 500. At
                                        ' Precision 2 this is written as "500.00" followed by the
                                        ' square-yard unit text. Any other readout leaves the
                                        ' value as read.
                                        readoutStr = ClassLabelSettings.Units(LabelSettings.Readout)
                                        ' Datadump is always in square feet so convert to the user setting.
                                        If ClassLabelSettings.DrawingUnits = Autodesk.Civil.Settings.DrawingUnitType.Feet Then
                                            If LabelSettings.Readout = Autodesk.Civil.AreaUnitType.SquareYard Then
                                                areaVal /= 9 ' nine square feet in one square yard
                                            End If
                                        Else
                                            ' With non-feet drawing units the value is not
                                            ' converted, and the unit text is forced to the
                                            ' square-foot label.
                                            readoutStr = ClassLabelSettings.Units(Autodesk.Civil.AreaUnitType.SquareFoot)
                                        End If

                                        ' "\P" is the MText paragraph break, so the area appears
                                        ' on a second line under the ID. For example, prefix "ID"
                                        ' and handle "2A3" give "ID 2A3" on the first line and the
                                        ' area on the second.
                                        AreaStr = "\P" & Trim(LabelSettings.AreaPrefix) & " " & _
                                            areaVal.ToString("F" & LabelSettings.Precision.ToString) & " " & Trim(readoutStr)
                                    Else
                                        AreaStr = ""
                                    End If
                                    ' Rev 2.0.0.0 End 
                                    Label = IDStr & AreaStr
                                    ' Create the jig
                                    If LabelSettings.AutoLayer Then
                                        ' With AutoLayer on, the label goes on the source entity's
                                        ' layer. The cast throws for a non-entity object, and the
                                        ' per-object catch logs it.
                                        Dim ent As Entity = CType(dbObject, Entity)
                                        ml = New MLeaderJig(Label, AreaCenter, ent.LayerId)
                                    Else
                                        ml = New MLeaderJig(Label, AreaCenter, LabelSettings.TextLayerObjectID)
                                    End If

                                    Dim curDwg As Database = db
                                    ' Runs the jig. The jig's Sampler returns Cancel on anything
                                    ' other than a picked point, which makes the drag status
                                    ' something other than OK.
                                    Dim dr As PromptResult = ed.Drag(ml)
                                    If dr.Status = PromptStatus.OK Then

                                        Dim btr_id As ObjectId = curDwg.BlockTableId

                                        ' ObjectId.GetObject works through the top transaction,
                                        ' which here is tr1, so the block table and model space
                                        ' are opened inside the same transaction that is committed
                                        ' below.
                                        btr_id = CType(CType(btr_id.GetObject(OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), ObjectId)
                                        Dim btr As BlockTableRecord = CType(btr_id.GetObject(OpenMode.ForWrite), BlockTableRecord)
                                        ' The multileader built by the jig is added to the
                                        ' database only on this path.
                                        btr.AppendEntity(ml.GetEntity())
                                        tr1.AddNewlyCreatedDBObject(ml.GetEntity(), True)
                                        tr1.Commit()
                                        wasLabelProcessed = True
                                    Else
                                        ' On cancel the multileader never reached the database, so
                                        ' it is disposed here. tr1 is then disposed without a
                                        ' commit, which rolls it back.
                                        ml.GetEntity().Dispose()
                                    End If
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                        Catch ex As System.Exception
                            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                        End Try
                    End Using
                Next
                ' Runs once after all ids have been handled, while the document lock is still
                ' held.
                SendCancel_Command(2)
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        ' True once at least one label has been committed, even if later objects failed or were
        ' cancelled.
        If wasLabelProcessed Then
            ed_WriteMessage("Hatch areas label processing complete.")
        Else
            ed_WriteMessage("No applicable hatch areas processed.")
        End If
    End Sub

    ''' <summary>
    ''' Returns the midpoint of the object's GeometricExtents, found by reflection, with Z set to 0.
    ''' For example, min (10,20) and max (30,60) give (20,40,0). An object with no such property
    ''' returns the origin.
    ''' </summary>
    Public Function getEntityCenterPoint(ByVal tr As Transaction, ByVal dbObject As DBObject) As Point3d
        Dim minPt As Point3d
        Dim maxPt As Point3d
        Dim ctrPt As Point3d = New Point3d(0, 0, 0)
        For Each prop As PropertyInfo In dbObject.GetType.GetProperties
            If prop.Name.ToLower = "geometricextents" Then
                Try
                    Dim oVal As Object = prop.GetValue(dbObject, Nothing)
                    Dim tmpExtents As Extents3d
                    ' A Nothing value falls back to a default Extents3d instead of failing the
                    ' cast.
                    If oVal Is Nothing Then
                        tmpExtents = New Extents3d()
                    Else
                        tmpExtents = CType(oVal, Extents3d)
                    End If
                    Dim gExt As Extents3d = tmpExtents
                    minPt = gExt.MinPoint
                    maxPt = gExt.MaxPoint
                    Dim dCtrX As Double = ((maxPt.X - minPt.X) / 2) + minPt.X
                    Dim dCtrY As Double = ((maxPt.Y - minPt.Y) / 2) + minPt.Y
                    ctrPt = New Point3d(dCtrX, dCtrY, 0.0)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' An AutoCAD exception is logged and the property scan continues. The point
                    ' stays at the origin unless a later match succeeds.
                    Log.Warn("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Log.Warn("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    ' Any other exception ends the scan, and the origin is returned.
                    Exit For
                End Try
            End If
        Next
        Return ctrPt
    End Function

    ''' <summary>
    ''' Matches the property name without regard to case. On success it returns True and passes the
    ''' value back through value; otherwise it returns False and sets value to Nothing.
    ''' </summary>
    Public Function HasProperty(ByVal target As DBObject, _
                             ByVal propertyName As String, _
                             ByRef value As Object) As Boolean
        Dim pros() As PropertyInfo = target.GetType().GetProperties()
        Dim pro As PropertyInfo
        Dim tmpValue As Object = Nothing

        For Each pro In pros
            If pro.Name.ToLower() = propertyName.ToLower() Then
                Try
                    ' PropertyInfo.GetValue wraps a getter's exception in a
                    ' TargetInvocationException, which is why the inner exception is inspected
                    ' below.
                    tmpValue = pro.GetValue(target, Nothing)
                    value = tmpValue
                    Return True
                Catch ex As System.Exception
                    If TypeOf ex.InnerException Is Autodesk.AutoCAD.Runtime.Exception Then
                        If CType(ex.InnerException, Autodesk.AutoCAD.Runtime.Exception) _
                        .ErrorStatus = Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable Then
                            ' A getter that reports NotApplicable does not end the search. Later
                            ' properties with a matching name are still tried.
                            Continue For
                        End If
                    End If
                    value = Nothing
                    ' Any other getter failure ends the search at once.
                    Return False
                End Try
            End If
        Next

        value = Nothing
        Return False
    End Function

    ''' <summary>
    ''' EntityJig around a single MLeader. The constructor sets up the text and leader cluster,
    ''' Sampler reads the cursor point, and Update draws the leader line from the fixed origin to
    ''' that point. GetEntity hands the finished MLeader back to the caller.
    ''' </summary>
    Public Class MLeaderJig
        Inherits EntityJig

        Private m_contents As String
        Private m_leaderIndex As Integer
        Private m_leaderLineIndex As Integer
        ''' <summary>
        ''' Fixed start of the leader line, which is the center point passed in by PlaceMTextLabel.
        ''' </summary>
        Private m_orgPoint As Point3d
        '3D point used as a reference for the jig
        Private m_tempPoint As Point3d

        'Create our jig so we can control the placement of our text
        Public Sub New(ByVal contents As String, ByVal origin As Point3d, ByVal layerId As ObjectId)
            'Use the entity type to make our entity
            MyBase.New(New MLeader)
            m_contents = contents
            m_orgPoint = origin
            Dim mtext As New MText
            mtext.SetDatabaseDefaults()
            With mtext
                .Rotation = LabelSettings.TextRotation
                ' With annotative text, no explicit height is set, so the leader's TextHeight
                ' below takes the MText's default height.
                If LabelSettings.TextAnnotationState = AnnotativeStates.True Then
                    .Annotative = LabelSettings.TextAnnotationState
                Else
                    .TextHeight = LabelSettings.TextHeight
                End If
                .Contents = m_contents
            End With
            Dim leader As MLeader = TryCast(MyBase.Entity, MLeader)
            ' SetDatabaseDefaults loses our Leader Style which then causes the entity to crash AutoCAD
            ' Because there's no seperate leader style settings.
            leader.SetDatabaseDefaults()
            ' The leader style is set after SetDatabaseDefaults so that the defaults do not
            ' replace it.
            leader.MLeaderStyle = LabelSettings.LeaderStyleObjectId
            leader.ContentType = ContentType.MTextContent
            leader.MText = mtext
            leader.TextStyleId = LabelSettings.TextStyleObjectID
            leader.LayerId = layerId
            leader.TextHeight = mtext.TextHeight
            leader.EnableDogleg = True
            leader.EnableFrameText = True
            leader.EnableLanding = True
            ' The dogleg length read before AddLeader is written back after it, so the leader
            ' keeps the value it had before the cluster was added.
            Dim dogleg As Double = leader.DoglegLength
            m_leaderIndex = leader.AddLeader
            leader.DoglegLength = dogleg
            ' -1 marks that no leader line exists yet; the first Update call creates it.
            m_leaderLineIndex = -1
            mtext.Dispose()
        End Sub

        Protected Overloads Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
            Dim jigOpts As New JigPromptPointOptions
            jigOpts.UserInputControls = UserInputControls.Accept3dCoordinates
            Dim dres As PromptPointResult = prompts.AcquirePoint(jigOpts)
            ' Returning NoChange for a repeated point skips a redundant Update.
            If dres.Status = PromptStatus.OK AndAlso m_tempPoint = dres.Value Then
                Return SamplerStatus.NoChange
            ElseIf dres.Status = PromptStatus.OK Then
                m_tempPoint = dres.Value
                Return SamplerStatus.OK
            Else
                ' Any status other than OK cancels the whole drag.
                Return SamplerStatus.Cancel
            End If
        End Function

        Protected Overloads Overrides Function Update() As Boolean
            Try
                Dim leader As MLeader = TryCast(MyBase.Entity, MLeader)
                ' On the first call the leader line is created with two vertices, the origin and
                ' the current cursor point. Later calls only move the last vertex.
                If m_leaderLineIndex = -1 Then
                    'create our leader and add our first vertex
                    ' which is always going to be
                    ' the origin
                    m_leaderLineIndex = leader.AddLeaderLine(m_leaderIndex)
                    leader.AddFirstVertex(m_leaderLineIndex, m_orgPoint)
                    leader.AddLastVertex(m_leaderLineIndex, m_tempPoint)
                Else
                    'update the last vertex to reflect
                    'the expected location of the text
                    'as provided by the jig
                    leader.SetLastVertex(m_leaderLineIndex, m_tempPoint)
                End If
                'update the location used for the contents
                'whenever it is decided to place the text
                leader.TextAttachmentDirection = TextAttachmentDirection.AttachmentHorizontal
                ' The text follows the cursor, so the leader's end point and the text location
                ' stay together.
                leader.TextLocation = m_tempPoint
            Catch ex As System.Exception
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                ' Returning False tells the jig that the entity could not be updated for this
                ' sample.
                Return False
            End Try
            Return True
        End Function

        Public Function GetEntity() As Entity
            ' Returns the multileader that the jig has been building. The caller either adds it to
            ' the database or disposes it.
            Return MyBase.Entity
        End Function
    End Class
End Module
End Namespace
