' Prompts the user to pick an entity and, when the pick lands inside an external reference,
' replaces it with a curve copied into the current drawing. GetEntity attaches
' OnPromptForEntityEnding only for the duration of one Editor.GetEntity call. The handler runs
' before that prompt returns and can swap the selected object. For an xref pick, it finds the
' nested entity, reads it in the xref database, and derives a curve from it: an alignment's base
' curve, a Civil entity's base curve, a picked vertex's owner, or a clone of a plain curve, with
' 3D polylines converted by classPLine. It then appends that curve to the current space and
' substitutes it as the result. The shared selEnt carries a display message and a Remove flag from
' the handler back to GetEntity's caller.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime


Public Class eventPromptForEntityEnding

    ''' <summary>
    ''' Shared by GetEntity and the handler; GetEntity replaces it on each call, and the handler
    ''' writes Message and Remove into it.
    ''' </summary>
    Public Shared selEnt As classSelectedEntity = Nothing

    Public Shared Function GetEntity(doc As Document, tr As Transaction, message As String) As classSelectedEntity

        ' A fresh instance means a message or Remove flag left from an earlier pick cannot carry
        ' over.
        selEnt = New classSelectedEntity

        Try

            AddHandler doc.Editor.PromptForEntityEnding, AddressOf OnPromptForEntityEnding

            Dim promptEntityOptions As New PromptEntityOptions(vbCrLf & message)
            ' OnPromptForEntityEnding runs inside this call, before entityResult is returned.
            Dim entityResult As PromptEntityResult = doc.Editor.GetEntity(promptEntityOptions)

            If entityResult.Status = PromptStatus.OK Then

                ' get selected object
                selEnt.SelectedObject = tr.GetObject(entityResult.ObjectId, OpenMode.ForRead)

                ' The default message is used only when the handler set none, which includes the
                ' handler clearing it to String.Empty.
                If selEnt.Message = Nothing Or selEnt.Message = String.Empty Then selEnt.Message = "Object Id: " & selEnt.SelectedObject.ObjectId.ToString

            Else

                message = Nothing
                ' A cancel or any other non-OK status yields Nothing, so callers must test for it.
                Return Nothing

            End If

            Return selEnt

        Catch ex As Exception

            message = Nothing
            ' Any exception during the prompt is also reported as Nothing.
            Return Nothing

        Finally

            RemoveHandler doc.Editor.PromptForEntityEnding, AddressOf OnPromptForEntityEnding

        End Try

    End Function

    Public Shared Sub OnPromptForEntityEnding(sender As Object, e As PromptForEntityEndingEventArgs)

        ' Cancelled or failed picks are left untouched.
        If e.Result.Status <> PromptStatus.OK Then Exit Sub

        Debug.WriteLine(GetType(Editor).Name & ".PromptForEntityEnding event has been raised.")

        Dim ed As Editor = CType(sender, Editor)
        Dim entId As ObjectId = e.Result.ObjectId
        ' This is the host drawing's database; the working database is reset to it after the xref
        ' has been read.
        Dim db As Database = entId.Database
        Dim tempCurve As Curve = Nothing

        Using tr As Transaction = db.TransactionManager.StartTransaction

            ' Only block references go down the xref path; every other entity falls to the Else
            ' branch.
            Dim bref As BlockReference = TryCast(tr.GetObject(entId, OpenMode.ForRead), BlockReference)

            If bref Is Nothing = False Then

                Dim btrId As ObjectId = bref.BlockTableRecord
                Dim btr As BlockTableRecord = tr.GetObject(btrId, OpenMode.ForRead)

                ' Block references that are not xrefs leave the selection unchanged.
                If btr Is Nothing = False AndAlso btr.IsFromExternalReference Then

                    ' Prompt for the nested entity
                    Dim pneo As New PromptNestedEntityOptions("")
                    ' Reusing the original pick point non-interactively finds the entity under the
                    ' cursor inside the xref without prompting the user again.
                    pneo.NonInteractivePickPoint = e.Result.PickedPoint
                    pneo.UseNonInteractivePickPoint = True
                    Dim pner As PromptNestedEntityResult = ed.GetNestedEntity(pneo)

                    If pner.Status = PromptStatus.OK Then

                        Try

                            ' Open the parent XRef with the current AutoCAD database set
                            Dim pickedEntId As ObjectId = pner.ObjectId
                            Dim xRefDb As Database = btr.GetXrefDatabase(True)
                            ' The xref database becomes the working database while its objects are
                            ' read; it is restored both after the Using block and in the Catch
                            ' block.
                            HostApplicationServices.WorkingDatabase = xRefDb

                            Using ttr As Transaction = xRefDb.TransactionManager.StartTransaction

                                Dim selectedEntity As DBObject = ttr.GetObject(pickedEntId, OpenMode.ForRead)

                                ' DXF class names beginning with "aecc" are Civil 3D objects,
                                ' handled through their base curve.
                                If selectedEntity.Id.ObjectClass.DxfName.ToLower.StartsWith("aecc") Then

                                    If TypeOf ttr.GetObject(selectedEntity.Id, OpenMode.ForRead) Is Autodesk.Civil.DatabaseServices.Alignment Then

                                        Dim workAlignment As Autodesk.Civil.DatabaseServices.Alignment = TryCast(ttr.GetObject(selectedEntity.Id, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Alignment)

                                        If workAlignment Is Nothing = False Then

                                            tempCurve = workAlignment.BaseCurve
                                            selEnt.Message = "Alignment: " & workAlignment.Name

                                        End If

                                    Else

                                        Dim workObject As Autodesk.Civil.DatabaseServices.Entity = TryCast(ttr.GetObject(selectedEntity.Id, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Entity)
                                        If workObject Is Nothing = False Then

                                            tempCurve = workObject.BaseCurve
                                            selEnt.Message = "Object Id: " & selectedEntity.Id.ToString

                                        End If

                                    End If

                                ElseIf TypeOf selectedEntity Is Autodesk.AutoCAD.DatabaseServices.PolylineVertex3d Then

                                    ' A picked vertex is not itself a curve, so its owning
                                    ' polyline is used instead, cloned so the copy can be appended
                                    ' to the host drawing.
                                    Dim workPoly = TryCast(ttr.GetObject(selectedEntity.OwnerId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Curve)

                                    If workPoly Is Nothing = False Then

                                        tempCurve = CType(workPoly.Clone, Autodesk.AutoCAD.DatabaseServices.Curve)
                                        selEnt.Message = "Object Id: " & selectedEntity.Id.ToString

                                    End If

                                Else

                                    Dim workCurve = TryCast(ttr.GetObject(selectedEntity.Id, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Curve)

                                    If Not workCurve Is Nothing Then

                                        ' The clone is not tied to the xref database, which allows
                                        ' it to be appended to the current space.
                                        tempCurve = CType(workCurve.Clone, Autodesk.AutoCAD.DatabaseServices.Curve)
                                        selEnt.Message = "Object Id: " & selectedEntity.Id.ToString

                                    End If

                                End If

                                ' 3D polylines are converted through classPLine, and the
                                ' intermediate clone is disposed once the converted curve replaces
                                ' it.
                                If TypeOf tempCurve Is Autodesk.AutoCAD.DatabaseServices.Polyline3d Then

                                    Dim line3d = TryCast(tempCurve, Autodesk.AutoCAD.DatabaseServices.Polyline3d)

                                    If Not line3d Is Nothing Then

                                        tempCurve = classPLine.CreatePolylineFromPolyline3d(line3d)
                                        line3d.Dispose()

                                    End If

                                End If

                                ttr.Commit()

                            End Using

                            ' Reset the current AutoCAD database
                            HostApplicationServices.WorkingDatabase = db

                            If tempCurve Is Nothing = False Then

                                ' Create (open) the equivalent object on the current drawing.
                                Dim btr1 As BlockTableRecord = tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)

                                ' save to current space
                                If btr1 = Nothing Then

                                    tempCurve.Dispose()
                                    Exit Sub

                                End If

                                ' The new curve is registered with the outer transaction, so it is
                                ' saved only when tr.Commit runs at the end of the handler.
                                Dim objId As ObjectId = btr1.AppendEntity(tempCurve)
                                tr.AddNewlyCreatedDBObject(tempCurve, True)
                                tr.TransactionManager.QueueForGraphicsFlush()

                                ' Substituting the new object makes GetEntity receive the copy's
                                ' ObjectId instead of the xref entity.
                                Dim selObjNested As New SelectedObject(objId, SelectionMethod.NonGraphical, IntPtr.Zero)
                                ' Set only when a copy was appended, so callers can tell this case
                                ' apart from a directly picked object.
                                selEnt.Remove = True
                                e.ReplaceSelectedObject(selObjNested)

                            Else

                                ' With no usable curve, the message is cleared so GetEntity falls
                                ' back to its default, and the original selection stands.
                                selEnt.Message = String.Empty
                                Exit Sub

                            End If

                        Catch ex As Exception
                            ' Any failure while reading the xref restores the working database,
                            ' logs the error, and leaves the selection unchanged.
                            HostApplicationServices.WorkingDatabase = db
                            Debug.WriteLine(GetType(Editor).Name & ".SelectAlignment (nested): " & ex.Message)

                        End Try

                    End If

                End If

            Else

                ' first get selected object (alignment)
                Dim selObj = tr.GetObject(e.Result.ObjectId, OpenMode.ForRead)

                ' For a non-xref pick, only the message changes: Civil objects get an alignment
                ' name or an id, and every other entity leaves Message empty.
                If selObj.Id.ObjectClass.DxfName.ToLower.StartsWith("aecc") Then

                    If TypeOf tr.GetObject(selObj.Id, OpenMode.ForRead) Is Autodesk.Civil.DatabaseServices.Alignment Then

                        Dim workAlignment As Autodesk.Civil.DatabaseServices.Alignment = TryCast(tr.GetObject(selObj.Id, OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Alignment)
                        If workAlignment Is Nothing = False Then

                            tempCurve = workAlignment.BaseCurve
                            selEnt.Message = "Alignment: " & workAlignment.Name

                        End If

                    Else

                        Dim workObject As Autodesk.Aec.DatabaseServices.Entity = TryCast(tr.GetObject(selObj.Id, OpenMode.ForRead), Autodesk.Aec.DatabaseServices.Entity)
                        If workObject Is Nothing = False Then

                            tempCurve = workObject.BaseCurve
                            selEnt.Message = "Object Id: " & selObj.Id.ToString

                        End If

                    End If

                End If

            End If

            ' Committing here is what saves any curve appended in the xref branch.
            tr.Commit()

        End Using

    End Sub

End Class
