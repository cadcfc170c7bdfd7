' Fills three list views on a modeless table-data form with rows describing drawing content:
' entities picked through a DXF type filter, every object in model space, and every registered
' application name. GetTableData creates and shows the shared form instance, and the three listing
' methods write straight into its list views, so they rely on that form existing first. Each
' listing method opens an open/close transaction on db, clears its list, adds one numbered row per
' object, commits, and logs any exception instead of rethrowing it. Entity rows are coloured dark
' green when the object carries extended data and navy when it does not.
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Reflection
Namespace EntityManager
Module moduleTableData
    ''' <summary>
    ''' The -4 entries "&lt;or" and "or&gt;" bracket the DxfCode.Start tests, so an entity passes
    ''' when its DXF type name equals any one of the listed names.
    ''' </summary>
    Dim SelectionFilter As TypedValue() = {
        New TypedValue(-4, "<or"),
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
        New TypedValue(-4, "or>")}

    Public Sub GetTableData()

        ' A new form is built only when none exists or the last one was closed and disposed; if a
        ' live form is already open, nothing is done and it is not shown again.
        If frmTableData Is Nothing OrElse frmTableData.IsDisposed Then
            frmTableData = New formTableData()
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmTableData)
        End If

    End Sub

    Public Sub ListCurrentSelectionSetObjects()

        ' This outer Try catches failures raised outside the inner block, such as from starting or
        ' disposing the transaction.
        Try

            Using tr = db.TransactionManager.StartOpenCloseTransaction
                Try
                    frmTableData.ListViewSelectionSet.Items.Clear()

                    frmTableData.ListViewSelectionSet.Items.Clear()

                    ' The result may be Nothing, which the check below turns into an empty list
                    ' rather than an error.
                    Dim ids = EntityGetter.GetPeltelinEntities(SelectionFilter, False)


                    Dim row = 0
                    If ids IsNot Nothing Then

                        For Each objId As ObjectId In ids
                            If Not IsDBNull(objId) Then

                                ' Numbering is incremented before the row is added, so the first
                                ' row is labelled 1, the second 2, and so on.
                                row = row + 1
                                Dim li As ListViewItem = frmTableData.ListViewSelectionSet.Items.Add(row.ToString())
                                li.SubItems.Add(objId.ObjectClass.DxfName)
                                li.SubItems.Add(objId.ToString())
                                li.SubItems.Add(objId.Handle.ToString())
                                ' The ObjectId is kept in Tag so later handlers can recover the
                                ' object behind a selected row.
                                li.Tag = objId
                                ' Each entity is opened for read only to test its XData; a Nothing
                                ' buffer means no extended data is attached.
                                If tr.GetObject(objId, OpenMode.ForRead).XData Is Nothing Then
                                    li.ForeColor = Color.Navy
                                Else
                                    li.ForeColor = Color.DarkGreen

                                End If
                            End If

                        Next
                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
                Catch ex As Exception
                    Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
                Finally
                    ' The transaction only reads, so committing in Finally closes it the same way
                    ' whether the loop finished or threw.
                    tr.Commit()
                End Try
            End Using


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
        End Try

    End Sub


    Public Sub OpenTransactionManager()
        Try

            Using acTrans = db.TransactionManager.StartOpenCloseTransaction
                Try
                    Dim acBlkTbl As BlockTable
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTbl = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                    ' The model space record enumerates the ObjectIds of all its entities, with no
                    ' type filter, unlike the selection list above.
                    acBlkTblRec = DirectCast(acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

                    Dim counter = 1

                    frmTableData.ListViewModalSpace.Items.Clear()

                    For Each id As ObjectId In acBlkTblRec


                        ' XData is read before the row is added so the colour choice below needs
                        ' no second open.
                        Dim rbId As ResultBuffer = acTrans.GetObject(id, OpenMode.ForRead).XData

                        ' Column order differs from the selection list: DXF name comes first and
                        ' the running counter second.
                        Dim item As ListViewItem = frmTableData.ListViewModalSpace.Items.Add(id.ObjectClass.DxfName)
                        item.SubItems.Add(counter.ToString())
                        item.SubItems.Add(id.ToString())
                        item.SubItems.Add(id.Handle.ToString())
                        item.Tag = id
                        If rbId Is Nothing Then
                            item.ForeColor = Color.Navy
                        Else
                            item.ForeColor = Color.DarkGreen

                        End If

                        ' Counter starts at 1 and rises once per entity, so it reflects
                        ' enumeration order within model space.
                        counter = counter + 1
                    Next
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
                Catch ex As Exception
                    Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
                Finally
                    acTrans.Commit()
                End Try
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
        End Try

    End Sub

    Public Sub OpenRegisteredApplicationTable()
        Try

            Using acTrans = db.TransactionManager.StartOpenCloseTransaction
                Try

                    Dim acRegAppTbl As RegAppTable

                    acRegAppTbl = acTrans.GetObject(db.RegAppTableId, OpenMode.ForRead)

                    Dim acRegAppTblRec As RegAppTableRecord

                    Dim counter = 1

                    frmTableData.ListViewRegAppTable.Items.Clear()

                    ' Each ObjectId in the table is opened to read its record name; these rows get
                    ' no Tag and no colour.
                    For Each regAppId As ObjectId In acRegAppTbl

                        acRegAppTblRec = acTrans.GetObject(regAppId, OpenMode.ForRead)
                        Dim item As ListViewItem = frmTableData.ListViewRegAppTable.Items.Add(acRegAppTblRec.Name)
                        item.SubItems.Add(counter.ToString())
                        item.SubItems.Add(regAppId.ToString())
                        item.SubItems.Add(regAppId.Handle.ToString())
                        counter = counter + 1
                    Next
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
                Catch ex As Exception
                    Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
                Finally
                    acTrans.Commit()
                End Try
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " + MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message)
        End Try

    End Sub


End Module
End Namespace
