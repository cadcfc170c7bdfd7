' Places multileader labels on drawing entities such as hatches, showing an ID built from each
' entity's handle and, optionally, its area. For each object id, a transaction opens the object
' and reads its handle and area through reflection with HasProperty. getEntityCenterPoint finds
' the middle of the object's geometric extents, and the user then drags an MLeaderJig from that
' point to place the text. Each accepted leader is appended to model space and committed in its
' own transaction, and a cancelled one is disposed. HatchObjectID must be set before
' PlaceHatchLabel is called.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Reflection
Imports Autodesk.Civil


Namespace EntityManagerCore
Module moduleLabel
    ''' <summary>
    ''' Read only by PlaceHatchLabel, so callers must assign it first; the id is passed through
    ''' unchecked.
    ''' </summary>
    Public HatchObjectID As ObjectId
    Private frmLabel As formLabel
    ''' <summary>
    ''' Overwritten for each entity in PlaceMTextLabel and used as the fixed start point of that
    ''' entity's leader.
    ''' </summary>
    Private AreaCenter As Point3d
    Private CircleRadius As Double
    ''' <summary>
    ''' Shows the form modeless with the main form as owner, so this returns at once while the user
    ''' keeps working in the drawing; failures are only logged.
    ''' </summary>
    Public Sub ProcessLabelEntity()

        Try
            frmLabel = New formLabel
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(moduleMain.frmMain, frmLabel)
        Catch exAutoCAD As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & exAutoCAD.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Public Sub PlaceHatchLabel()

        PlaceMTextLabel(HatchObjectID)

    End Sub

    ''' <summary>
    ''' Wraps the single id in a one-element array and passes Nothing as the skip list, so no handle
    ''' is excluded.
    ''' </summary>
    Public Sub PlaceMTextLabel(ByVal id As ObjectId)

        Dim ObjectIDs() As ObjectId = New ObjectId() {id}

        PlaceMTextLabel(ObjectIDs, Nothing)
    End Sub

    ''' <summary>
    ''' hNames lists handles to skip. Each id gets its own transaction, so one label is committed or
    ''' dropped without affecting the others, and an exception on one entity is logged before the
    ''' loop moves on. bRet turns True once any leader is committed, and it picks the closing editor
    ''' message.
    ''' </summary>
    Public Sub PlaceMTextLabel(ByVal ids() As ObjectId, ByVal hNames As List(Of String))

        Dim bRet As Boolean = False

        Try

            ' The database is written to while the modeless dialog opened by ProcessLabelEntity
            ' may be active, so the document is locked for the whole loop.
            Using doc.LockDocument

                For Each id In ids

                    Using tr As Transaction = doc.TransactionManager.StartTransaction()
                        Try

                            Dim dbObject As DBObject = tr.GetObject(id, OpenMode.ForWrite)
                            Dim oHandle As New Object

                            ' Properties start from the entity's XData; Handle and Area are then
                            ' replaced by the object's live property values where they exist.
                            Dim Props As Properties = New Properties(New EntityAttributes(True).LoadAttributesFromXData(dbObject.XData, ""))

                            ' Only objects exposing a Handle property get a label; for others the
                            ' transaction ends uncommitted.
                            If HasProperty(dbObject, "Handle", oHandle) Then

                                Props.Handle = oHandle.ToString

                                If hNames IsNot Nothing Then

                                    ' A handle already in hNames is skipped, so entities that
                                    ' already carry a label are not labelled twice.
                                    If hNames.Contains(Props.Handle) = True Then
                                        Continue For
                                    End If

                                End If

                                AreaCenter = getEntityCenterPoint(tr, dbObject)

                                'if true then there is no valid extents
                                If AreaCenter.Equals(New Point3d(0, 0, 0)) Then
                                    Continue For
                                End If

                                Dim Text As String
                                Dim AreaDisplay As Double
                                Dim AreaUnits As String
                                Dim AreaTXT As String = ""

                                If HasProperty(dbObject, "Area", oHandle) Then
                                    Props.Area = oHandle.ToString
                                End If

                                Text = ""

                                Dim labelId As String

                                ' For example, prefix "ID" and handle "1F4" give "ID 1F4".
                                labelId = Trim(LabelSettings.IDPrefix) & " " & Props.Handle

                                Text = Trim(labelId)


                                ' The area line is added after a line feed, so the label has two
                                ' lines; a zero or missing area leaves only the ID line.
                                If LabelSettings.DrawAreaText AndAlso Props.Area > 0.0 Then

                                    AreaDisplay = Val(Props.Area)
                                    AreaUnits = ClassLabelSettings.Units(LabelSettings.Readout)

                                    ' For foot drawings the configured readout unit is used, with
                                    ' square feet divided by 9 for square yards, e.g. 450 becomes
                                    ' 50. For any other drawing unit the value is left unscaled
                                    ' and labelled as square meters.
                                    If ClassLabelSettings.DrawingUnits = Autodesk.Civil.Settings.DrawingUnitType.Feet Then
                                        If LabelSettings.Readout = AreaUnitType.SquareYard Then
                                            AreaDisplay = AreaDisplay / 9
                                        End If
                                    Else
                                        AreaUnits = ClassLabelSettings.Units(AreaUnitType.SquareMeter)
                                    End If
                                    ' Precision sets the number of "F" format digits, e.g.
                                    ' Precision 2 turns 1234.5 into "1234.50".
                                    Text = Text & vbLf & Trim(LabelSettings.AreaPrefix) & " " & AreaDisplay.ToString("F" & LabelSettings.Precision.ToString) & " " & Trim(AreaUnits)

                                End If
                                Dim leader As MLeaderJig
                                Dim prEntity As PromptResult

                                ' AutoLayer puts the leader on the labelled entity's own layer;
                                ' otherwise the configured text layer is used.
                                If LabelSettings.AutoLayer Then
                                    leader = New MLeaderJig(Text, AreaCenter, CType(dbObject, Entity).LayerId)
                                Else
                                    leader = New MLeaderJig(Text, AreaCenter, LabelSettings.TextLayerObjectID)

                                End If
                                ' Drag calls Sampler and Update repeatedly until the user picks a
                                ' point or cancels.
                                prEntity = ed.Drag(leader)

                                If prEntity.Status = PromptStatus.OK Then
                                    ' Add the jig entity to the modelspace
                                    Dim bt As BlockTable = CType(db.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)
                                    Dim btr As BlockTableRecord = CType(CType(bt, SymbolTable)(BlockTableRecord.ModelSpace).GetObject(OpenMode.ForWrite), BlockTableRecord)

                                    btr.AppendEntity(leader.GetEntity)


                                    ' Registering the new leader with tr makes it part of this
                                    ' entity's commit.
                                    tr.AddNewlyCreatedDBObject(leader.GetEntity, True)
                                    tr.Commit()
                                    bRet = True

                                Else
                                    ' A cancelled leader never enters the database, so it is
                                    ' disposed here, and the transaction ends without a commit.
                                    leader.GetEntity.Dispose()
                                End If

                            End If

                        Catch exAutoCAD As Autodesk.AutoCAD.Runtime.Exception
                            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & exAutoCAD.Message)
                        Catch ex As System.Exception
                            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                        End Try

                    End Using
                Next
                SendCancel_Command(2)

            End Using
        Catch exAutoCAD As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & exAutoCAD.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

        If bRet = True Then
            ed_WriteMessage("Hatch areas label processing complete.")
        Else
            ed_WriteMessage("No applicable hatch areas processed.")
        End If
    End Sub


    ' Our MLeaderJig
    Public Class MLeaderJig
        Inherits EntityJig
        ''' <summary>
        ''' The label text, kept so the MText content can be set in the constructor.
        ''' </summary>
        Private m_contents As String
        ''' <summary>
        ''' Index returned by AddLeader, which later receives the single leader line.
        ''' </summary>
        Private m_leaderIndex As Integer
        ''' <summary>
        ''' Stays -1 until the first Update adds the leader line; that test decides between adding
        ''' and moving vertices.
        ''' </summary>
        Private m_leaderLineIndex As Integer
        ''' <summary>
        ''' Fixed start of the leader line at the entity's center.
        ''' </summary>
        Private m_orgPoint As Point3d
        ''' <summary>
        ''' Latest cursor point, compared in Sampler to detect movement.
        ''' </summary>
        Private m_tempPoint As Point3d

        ' Constructor
        Public Sub New(ByVal contents As String, ByVal origin As Point3d, layerId As ObjectId)
            ' Create our leader with a single leadline
            ' and single associated mtext object
            MyBase.New(New MLeader)

            m_contents = contents
            m_orgPoint = origin

            ' Despite its name this is the label's MText; it is configured, assigned to the
            ' leader, then disposed at the end of the constructor.
            Dim arrow As New MText()
            arrow.SetDatabaseDefaults()

            With arrow

                .Rotation = LabelSettings.TextRotation
                ' Annotative text gets no fixed height here; only non-annotative text uses the
                ' configured TextHeight.
                If LabelSettings.TextAnnotationState = AnnotativeStates.True Then
                    Dim abc As DBObject = arrow

                    abc.Annotative = LabelSettings.TextAnnotationState
                Else
                    .TextHeight = LabelSettings.TextHeight
                End If
                .Contents = m_contents

            End With

            With TryCast(Me.Entity, MLeader)
                .SetDatabaseDefaults()
                .MLeaderStyle = LabelSettings.LeaderStyleObjectId
                .ContentType = ContentType.MTextContent
                .MText = arrow
                .TextStyleId = LabelSettings.TextStyleObjectID
                'Set our layer information
                CType(Entity, Entity).LayerId = layerId
                .TextHeight = arrow.TextHeight
                .EnableDogleg = True
                .EnableFrameText = True
                .EnableLanding = True
                Dim dDoglegLength As Double
                ' The dogleg length is saved before AddLeader and written back after it, so the
                ' leader keeps the length it had from defaults and style.
                dDoglegLength = .DoglegLength
                m_leaderIndex = .AddLeader()
                .DoglegLength = dDoglegLength
                m_leaderLineIndex = -1


            End With

            arrow.Dispose()

        End Sub

        ' Runs the jig
        Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
            ' Returning NoChange for an unmoved cursor avoids redundant updates; any status other
            ' than OK ends the drag as cancelled.
            Dim pr As PromptPointResult = prompts.AcquirePoint(New JigPromptPointOptions() With {.UserInputControls = UserInputControls.Accept3dCoordinates})
            If pr.Status = PromptStatus.OK AndAlso m_tempPoint = pr.Value Then Return SamplerStatus.NoChange
            If pr.Status = PromptStatus.OK Then
                m_tempPoint = pr.Value
                Return SamplerStatus.OK
            Else
                Return SamplerStatus.Cancel
            End If
        End Function

        ''' <summary>
        ''' The first call creates the leader line from origin to cursor; later calls only move its
        ''' last vertex. The text is placed at the cursor with horizontal attachment. Any exception
        ''' is logged, and False is returned.
        ''' </summary>
        Protected Overrides Function Update() As Boolean
            Dim leaderEntity As MLeader = TryCast(Entity, MLeader)
            Try
                'Set the text direction to the same as dragged
                ' direction
                'mleader jig tah might have be created with new leader
                'so throwing exception
                'Moved try catch to wrap failure code 7.4


                If m_leaderLineIndex = -1 Then
                    'Add our leader line
                    m_leaderLineIndex = leaderEntity.AddLeaderLine(m_leaderIndex)
                    leaderEntity.AddFirstVertex(m_leaderLineIndex, Me.m_orgPoint)
                    leaderEntity.AddLastVertex(m_leaderLineIndex, Me.m_tempPoint)
                Else
                    leaderEntity.SetLastVertex(m_leaderLineIndex, Me.m_tempPoint)
                End If

                'Set the jigging point so the text attaches to the
                ' leader line at the end point properly

                leaderEntity.TextAttachmentDirection = TextAttachmentDirection.AttachmentHorizontal

                leaderEntity.TextLocation = m_tempPoint

            Catch ex As System.Exception
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Return False
            End Try

            Return True
        End Function

        Public Function GetEntity() As Entity
            Return Me.Entity
        End Function

    End Class

    ''' <summary>
    ''' Reads GeometricExtents through reflection and returns the midpoint of its X and Y ranges
    ''' with Z set to 0. For example, min (2,4) and max (10,8) give (6,6,0). When no such property
    ''' exists, the origin is returned, which the caller treats as "no extents".
    ''' </summary>
    Public Function getEntityCenterPoint(tr As Transaction, dbObject As DBObject) As Point3d

        Dim oResults As New Point3d(0, 0, 0)

        Dim typer As Type = dbObject.GetType

        ' get properties
        Dim piInfo() As PropertyInfo = typer.GetProperties

        'make sure we select "geometricextents" and not "geometricextentsdata"
        For Each item In piInfo
            ' The exact lowercase comparison matches GeometricExtents only, not similarly named
            ' properties such as GeometricExtentsData.
            If item.Name.ToLower = "geometricextents" Then
                Try
                    Dim oVal = item.GetValue(dbObject, Nothing)
                    Dim oExtents As Extents3d

                    ' A null value falls back to a default Extents3d.
                    If oVal Is Nothing Then
                        oExtents = New Extents3d
                    Else
                        oExtents = oVal
                    End If

                    oResults = oExtents.MinPoint

                    Dim vector2d As Double
                    Dim vector1d As Double

                    vector2d = System.Math.Abs((oExtents.MaxPoint.X - oExtents.MinPoint.X) / 2)
                    vector1d = System.Math.Abs((oExtents.MaxPoint.Y - oExtents.MinPoint.Y) / 2)

                    vector2d = vector2d + oExtents.MinPoint.X
                    vector1d = vector1d + oExtents.MinPoint.Y
                    oResults = New Point3d(vector2d, vector1d, 0)

                Catch exAutoCAD As Autodesk.AutoCAD.Runtime.Exception
                    Log.Warn("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & exAutoCAD.Message)
                    ' On failure the loop stops and oResults is returned as it stands, still the
                    ' origin if GetValue threw.
                    Exit For
                Catch ex As System.Exception
                    Log.Warn("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Exit For
                End Try

            End If
        Next

        Return oResults

    End Function

    ''' <summary>
    ''' Matches property names case-insensitively and returns the value through the ByRef parameter.
    ''' Reflection wraps getter exceptions, so the AutoCAD error is checked on InnerException. A
    ''' NotApplicable error moves the search on, and if nothing else matches the result is False.
    ''' Any other error returns False at once with value set to Nothing.
    ''' </summary>
    Public Function HasProperty(target As DBObject, propertyName As String, ByRef value As Object) As Boolean

        Dim retval As Boolean
        Dim piInfo() As PropertyInfo = target.GetType.GetProperties()
        Dim result As Object = Nothing

        For Each pi In piInfo
            If pi.Name.ToLower = propertyName.ToLower Then
                Try
                    result = pi.GetValue(target, Nothing)
                    value = result
                    retval = True
                Catch ex As System.Exception
                    If TypeOf ex.InnerException Is Autodesk.AutoCAD.Runtime.Exception AndAlso CType(ex.InnerException, Autodesk.AutoCAD.Runtime.Exception).ErrorStatus = Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable Then
                        Continue For
                    Else
                        value = Nothing
                        retval = False
                    End If
                End Try

                Return retval

            End If
        Next

        ' This is reached when no property matches, or when every match was skipped as
        ' NotApplicable.
        value = Nothing
        retval = False
        Return retval
    End Function
End Module
End Namespace
