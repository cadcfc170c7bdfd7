' Fills three list views on the modeless table-data form with rows describing drawing objects: the
' current selection limited to a fixed set of entity types, every entity in model space, and every
' registered application record. GetTableData creates and shows the form only when it is absent or
' disposed. The three listing methods read the shared frmTableData and db, so the form must exist
' before they run. Each listing method opens an open-close transaction, clears its list, adds one
' row per object with a running counter, object id and handle, and logs any failure instead of
' rethrowing it.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports System.Reflection

Namespace EntityManagerCore
Module moduleTableData

    ''' <summary>
    ''' Each DXF start code sits between the "&lt;or" and "or&gt;" operators, so an entity passes if
    ''' its type matches any one name; a new type must go between those two operators, which have to
    ''' stay paired.
    ''' </summary>
    Private SelectionFilter() As TypedValue = New TypedValue() {
                                   New TypedValue(DxfCode.Operator, "<or"),
                                   New TypedValue(DxfCode.Start, "LINE"),
                                   New TypedValue(DxfCode.Start, "LWPOLYLINE"),
                                   New TypedValue(DxfCode.Start, "POLYLINE"),
                                   New TypedValue(DxfCode.Start, "MLINE"),
                                   New TypedValue(DxfCode.Start, "ELLIPSE"),
                                   New TypedValue(DxfCode.Start, "SPLINE"),
                                   New TypedValue(DxfCode.Start, "CIRCLE"),
                                   New TypedValue(DxfCode.Start, "HATCH"),
                                   New TypedValue(DxfCode.Start, "ARC"),
                                   New TypedValue(DxfCode.Start, "MTEXT"),
                                   New TypedValue(DxfCode.Start, "MULTILEADER"),
                                   New TypedValue(DxfCode.Start, "AECC_FEATURE_LINE"),
                                   New TypedValue(DxfCode.Start, "AECC_AUTO_CORRIDOR_FEATURE_LINE"),
                                   New TypedValue(DxfCode.Start, "INSERT"),
                                   New TypedValue(DxfCode.Start, "AECC_STRUCTURE"),
                                    New TypedValue(DxfCode.Operator, "or>")
                                        }

    Public Sub GetTableData()

        ' A closed modeless form is disposed, so a new instance is made then; while the current
        ' one is still open, a repeat call creates and shows nothing new.
        If IsNothing(frmTableData) OrElse frmTableData.IsDisposed Then
            frmTableData = New formTableData
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmTableData)
        End If

    End Sub

    Public Sub ListCurrentSelectionSetObjects()

        Try

            ' The transaction only reads objects; the Commit in the inner Finally ends it whether
            ' or not the loop failed, and Using then disposes it.
            Using tr = db.TransactionManager.StartOpenCloseTransaction()
                Try

                    frmTableData.ListViewSelectionSet.Items.Clear()
                    frmTableData.ListViewSelectionSet.Items.Clear()

                    ' The returned array may be Nothing, which the check below treats as an empty
                    ' selection and leaves the list cleared.
                    Dim NObjectIds() As ObjectId = EntityGetter.GetPeltelinEntities(SelectionFilter, False)

                    Dim Counter As Integer = 0
                    If NObjectIds IsNot Nothing Then
                        For Each objectId As ObjectId In NObjectIds
                            If IsDBNull(objectId) Then Continue For
                            ' Counter is raised before the row is added, so the first listed
                            ' entity is numbered 1 and skipped ids use up no number.
                            Counter += 1
                            ' In each item, row HandleDefineData the number
                            With frmTableData.ListViewSelectionSet.Items.Add(Counter.ToString)
                                ' put in the second column the class
                                .SubItems.Add(objectId.ObjectClass.DxfName)
                                'put in the third column the name of the object
                                .SubItems.Add(objectId.ToString)
                                ' put in the fourth column the handle
                                .SubItems.Add(objectId.Handle.ToString)
                                ' stores the object
                                'assigns the object to the Tag
                                .Tag = objectId
                                Dim entityObject As DBObject
                                ' The entity is opened only to read its extended data, which sets
                                ' the row color: navy when XData is Nothing, dark green otherwise.
                                entityObject = tr.GetObject(objectId, OpenMode.ForRead)

                                Dim xData As ResultBuffer

                                xData = entityObject.XData

                                If xData Is Nothing Then
                                    .ForeColor = Color.Navy
                                Else
                                    .ForeColor = Color.DarkGreen
                                End If

                            End With

                        Next

                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' A failure part way through leaves the rows already added in the list; the
                    ' error is only logged, and the Finally still commits.
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Finally
                    tr.Commit()
                End Try

            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            ' The outer handlers catch failures outside the inner Try, such as starting the
            ' transaction or committing it, for example when db is Nothing.
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        Catch ex As System.Exception

            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        End Try

    End Sub

    Public Sub OpenTransactionManager()

        Dim bt As BlockTable
        Dim btr As BlockTableRecord
        Dim Counter As Integer

        Try

            Using tr = db.TransactionManager.StartOpenCloseTransaction()
                Try
                    bt = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                    ' Model space is looked up through the block table by its standard name;
                    ' enumerating the record then yields the ObjectId of every entity it owns.
                    btr = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                    ' Unlike the selection list, here the DXF name is the first column and the
                    ' counter the second; the counter starts at 1 and goes up after each row, so
                    ' three entities get 1, 2 and 3.
                    Counter = 1

                    'limpiara antes de insertar
                    frmTableData.ListViewModalSpace.Items.Clear()

                    ' Every entity is listed, with no type filter, so a large drawing adds one row
                    ' per entity in a single pass.
                    For Each objectId As ObjectId In btr
                        Dim entityObject As DBObject

                        ' Open the entity for read
                        entityObject = tr.GetObject(objectId, OpenMode.ForRead)

                        Dim xData As ResultBuffer

                        xData = entityObject.XData

                        ' In each item, row HandleDefineData the number
                        With frmTableData.ListViewModalSpace.Items.Add(objectId.ObjectClass.DxfName)
                            ' put in the second column the counter
                            .SubItems.Add(Counter.ToString)
                            'put in the third column the name of the object
                            .SubItems.Add(objectId.ToString)
                            ' put in the fourth column the handle
                            .SubItems.Add(objectId.Handle.ToString)
                            ' The ObjectId is kept on the row so that other code reading the list
                            ' can reopen the object by id.
                            .Tag = objectId
                            If xData Is Nothing Then
                                .ForeColor = Color.Navy
                            Else
                                .ForeColor = Color.DarkGreen
                            End If
                        End With

                        Counter = Counter + 1
                    Next

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Finally
                    ' Committing here, even after a caught error, ends the read-only transaction
                    ' normally rather than aborting it.
                    tr.Commit()
                End Try

            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        Catch ex As System.Exception

            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        End Try

    End Sub

    Public Sub OpenRegisteredApplicationTable()

        Dim regAppTbl As RegAppTable
        Dim regAppName As RegAppTableRecord

        Dim Counter As Integer

        Try

            Using tr = db.TransactionManager.StartOpenCloseTransaction()

                Try

                    ' The registered application table holds one record per application name; each
                    ' one is opened for read only to get its Name.
                    regAppTbl = tr.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    Counter = 1

                    frmTableData.ListViewRegAppTable.Items.Clear()

                    For Each objectId As ObjectId In regAppTbl

                        regAppName = tr.GetObject(objectId, OpenMode.ForRead)

                        ' Rows are headed by the application name and get no color and no Tag,
                        ' since this table has no extended data to check.
                        With frmTableData.ListViewRegAppTable.Items.Add(regAppName.Name)

                            .SubItems.Add(Counter.ToString)
                            .SubItems.Add(objectId.ToString)
                            .SubItems.Add(objectId.Handle.ToString)

                        End With
                        ' The counter numbers the records in table order, starting at 1, the same
                        ' way as the model space list.
                        Counter = Counter + 1
                    Next

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Finally
                    ' As in the other two methods, the commit runs in Finally, so the transaction
                    ' is closed even when reading a record fails.
                    tr.Commit()
                End Try

            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

End Module
End Namespace
