' Lets a command pick a curve, including one inside an attached external reference. GetEntity
' stores a fresh SelectedEntity in the shared selEnt, hooks OnPromptForEntityEnding to the editor,
' and prompts for an entity. The handler runs before the prompt returns. For a pick on an xref
' block reference, it copies the nested curve into the host drawing's current space and swaps that
' copy into the prompt result. GetEntity then opens whatever the result points to through the
' caller's transaction. Because selEnt is shared, only one such prompt can be in progress at a
' time.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class PromptForEntityEndingEventHandler

    ''' <summary>
    ''' GetEntity creates this object and the handler fills it during the same prompt. It carries
    ''' the message and the Remove flag back to the caller.
    ''' </summary>
    Public Shared selEnt As SelectedEntity = Nothing

    Public Shared Function GetEntity(doc As Document, civilTran As Transaction, message As String) As SelectedEntity

        selEnt = New SelectedEntity

        Try

            ' The handler is attached only for this prompt and detached in Finally, so it does not
            ' stay attached for later prompts.
            AddHandler doc.Editor.PromptForEntityEnding, AddressOf OnPromptForEntityEnding

            Dim peo As PromptEntityOptions = New PromptEntityOptions(vbCrLf & message)
            Dim per As PromptEntityResult = doc.Editor.GetEntity(peo)

            If per.Status = PromptStatus.OK Then
                ' The object belongs to the caller's transaction and is only usable while that
                ' transaction is open. If the handler replaced the pick, this is the copy it
                ' appended.
                selEnt.SelectedObject = civilTran.GetObject(per.ObjectId, OpenMode.ForRead)
                ' A message set by the handler, such as an alignment name, is kept. Otherwise the
                ' id of the returned object is used.
                If selEnt.Message = Nothing Or selEnt.Message = String.Empty Then
                    selEnt.Message = "Object Id: " + selEnt.SelectedObject.ObjectId.ToString
                End If
            Else
                'user hit Escape
                message = Nothing
                Return Nothing
            End If

            Return selEnt

        Catch ex As System.Exception
            'user hit Escape
            message = Nothing
            ' Any exception during the prompt is treated like a cancel and yields Nothing.
            Return Nothing
        Finally
            RemoveHandler doc.Editor.PromptForEntityEnding, AddressOf OnPromptForEntityEnding
        End Try

    End Function

    ''' <summary>
    ''' Acts only on successful picks. A pick is replaced only when it lands on a block reference
    ''' whose definition comes from an external reference. For direct picks of Civil 3D objects,
    ''' only the message is set.
    ''' </summary>
    Public Shared Sub OnPromptForEntityEnding(sender As Object, e As PromptForEntityEndingEventArgs)

        Dim baseCurve As Curve = Nothing

        If e.Result.Status = PromptStatus.OK Then

            Dim ed As Editor = sender
            Dim id As ObjectId = e.Result.ObjectId
            Dim db As Database = id.Database

            Using outerTrans As Transaction = db.TransactionManager.StartTransaction

                Dim br As BlockReference = TryCast(outerTrans.GetObject(id, OpenMode.ForRead), BlockReference)

                If Not br Is Nothing Then
                    Dim btrId As ObjectId = br.BlockTableRecord
                    Dim btr As BlockTableRecord = outerTrans.GetObject(btrId, OpenMode.ForRead)
                    If Not btr Is Nothing Then
                        If btr.IsFromExternalReference Then
                            ' For an xref, the pick is repeated at the same point as a nested
                            ' selection without user input. This returns the entity inside the
                            ' xref rather than the block reference.
                            Dim pneo As PromptNestedEntityOptions = New PromptNestedEntityOptions("")
                            pneo.NonInteractivePickPoint = e.Result.PickedPoint
                            pneo.UseNonInteractivePickPoint = True
                            Dim res As PromptNestedEntityResult = ed.GetNestedEntity(pneo)

                            If res.Status = PromptStatus.OK Then
                                Try

                                    Dim nestId As ObjectId = CType(res, PromptEntityResult).ObjectId

                                    'get database from xref block reference
                                    Dim xrefDatabase As Database = btr.GetXrefDatabase(True)
                                    ' The xref database is the working database only while its
                                    ' objects are read. It is reset afterwards, and again in
                                    ' Finally, so an error cannot leave it switched.
                                    HostApplicationServices.WorkingDatabase = xrefDatabase

                                    Using innerTrans As Transaction = xrefDatabase.TransactionManager.StartTransaction()
                                        Dim dbo As DBObject = innerTrans.GetObject(nestId, OpenMode.ForRead)

                                        ' Civil 3D objects have DXF class names starting with
                                        ' aecc. An alignment supplies its base curve and its name,
                                        ' and any other AEC entity supplies only its base curve.
                                        If dbo.Id.ObjectClass.DxfName.ToLower.StartsWith("aecc") Then
                                            If TypeOf innerTrans.GetObject(dbo.Id, OpenMode.ForRead) Is Alignment Then
                                                Dim selAlignment As Alignment = TryCast(innerTrans.GetObject(dbo.Id, OpenMode.ForRead), Alignment)
                                                If Not selAlignment Is Nothing Then
                                                    baseCurve = selAlignment.BaseCurve
                                                    selEnt.Message = "Alignment: " + selAlignment.Name
                                                End If
                                            Else
                                                Dim baseEntity As Autodesk.Aec.DatabaseServices.Entity = TryCast(innerTrans.GetObject(dbo.Id, OpenMode.ForRead), Autodesk.Aec.DatabaseServices.Entity)
                                                If Not baseEntity Is Nothing Then
                                                    baseCurve = baseEntity.BaseCurve
                                                    selEnt.Message = "Object Id: " + dbo.Id.ToString
                                                End If
                                            End If
                                        ElseIf TypeOf dbo Is PolylineVertex3d Then
                                            ' When the nested pick yields a 3D polyline vertex,
                                            ' the owning curve is cloned instead. Clone gives a
                                            ' copy owned by no database, which can later be
                                            ' appended to the host drawing.
                                            Dim basecurveTmp3 As Curve = TryCast(innerTrans.GetObject(dbo.OwnerId, OpenMode.ForRead), Curve)
                                            If Not basecurveTmp3 Is Nothing Then
                                                baseCurve = basecurveTmp3.Clone
                                                selEnt.Message = "Object Id: " + dbo.Id.ToString
                                            End If
                                        Else
                                            Dim basecurveTmp As Curve = TryCast(innerTrans.GetObject(dbo.Id, OpenMode.ForRead), Curve)
                                            If Not basecurveTmp Is Nothing Then
                                                baseCurve = basecurveTmp.Clone
                                                selEnt.Message = "Object Id: " + dbo.Id.ToString
                                            End If
                                        End If

                                        ' A cloned 3D polyline is replaced by a flat Polyline2d
                                        ' built from its vertices. The clone is disposed because
                                        ' it is never added to a database.
                                        If TypeOf (baseCurve) Is Polyline3d Then
                                            Dim tmpPolyline3d As Polyline3d = TryCast(baseCurve, Polyline3d)
                                            If Not tmpPolyline3d Is Nothing Then
                                                baseCurve = Pline.CreatePolylineFromPolyline3d(tmpPolyline3d)
                                                tmpPolyline3d.Dispose()
                                            End If
                                        End If

                                        Call innerTrans.Commit()

                                    End Using

                                    HostApplicationServices.WorkingDatabase = db

                                    If Not baseCurve Is Nothing Then
                                        'Add Polyline to current space
                                        Dim curSpace As BlockTableRecord = outerTrans.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
                                        ' Exit Sub leaves the Using block before Commit, so
                                        ' outerTrans is disposed uncommitted and rolled back.
                                        If curSpace = Nothing Then
                                            baseCurve.Dispose()
                                            Exit Sub
                                        End If

                                        ' The copy becomes an entity in the host drawing's current
                                        ' space. QueueForGraphicsFlush makes it appear before the
                                        ' prompt finishes.
                                        Dim entId As ObjectId = curSpace.AppendEntity(baseCurve)
                                        outerTrans.AddNewlyCreatedDBObject(baseCurve, True)
                                        outerTrans.TransactionManager.QueueForGraphicsFlush()
                                        ' Replacing the selected object makes GetEntity's result
                                        ' carry the new entity's id. Remove marks that this entity
                                        ' was created by the handler.
                                        Dim selObj As SelectedObject = New SelectedObject(entId, SelectionMethod.NonGraphical, IntPtr.Zero)
                                        selEnt.Remove = True
                                        e.ReplaceSelectedObject(selObj)
                                    Else
                                        ' With no curve, the message is cleared, so GetEntity
                                        ' falls back to the id of the original pick.
                                        selEnt.Message = String.Empty
                                        Exit Sub
                                    End If

                                Catch ex1 As System.Exception
                                    'blank section to capture possible issue with displaying the dragged polyline
                                Finally
                                    HostApplicationServices.WorkingDatabase = db
                                End Try
                            End If
                        End If
                    End If
                Else

                    ' Outside an xref, only Civil 3D objects are examined and only Message
                    ' changes. The picked object stays in the prompt result.
                    Dim dbo As DBObject = outerTrans.GetObject(e.Result.ObjectId, OpenMode.ForRead)
                    If dbo.Id.ObjectClass.DxfName.ToLower.StartsWith("aecc") Then
                        If TypeOf outerTrans.GetObject(dbo.Id, OpenMode.ForRead) Is Alignment Then
                            Dim selAlignment As Alignment = TryCast(outerTrans.GetObject(dbo.Id, OpenMode.ForRead), Alignment)
                            If Not selAlignment Is Nothing Then
                                baseCurve = selAlignment.BaseCurve
                                selEnt.Message = "Alignment: " + selAlignment.Name
                            End If
                        Else
                            Dim baseEntity As Autodesk.Aec.DatabaseServices.Entity = TryCast(outerTrans.GetObject(dbo.Id, OpenMode.ForRead), Autodesk.Aec.DatabaseServices.Entity)
                            If Not baseEntity Is Nothing Then
                                baseCurve = baseEntity.BaseCurve
                                selEnt.Message = "Object Id: " + dbo.Id.ToString
                            End If
                        End If
                    End If
                End If

                Call outerTrans.Commit()

            End Using

        End If

    End Sub

End Class
