' Depending on a display state and on which pay-item rows are selected in a list view, each entity
' is either drawn by the base overrule or returned early without its base geometry. WorldDraw
' makes that choice for each entity using FDOTXDataExists. FDOTXDataExists reads the entity's
' ZalroRa xdata in a read-only open-close transaction and uses a ByRef flag to report whether the
' entity is owned by something other than model space.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Namespace EntityManager
Public Class classDrawableOverrule
    Inherits DrawableOverrule

    Public Overrides Function WorldDraw(drawable As Drawable, wd As WorldDraw) As Boolean
        ' Drawables with a null Id have no database object to look up, so they return True at once
        ' without base drawing.
        If drawable.Id.IsNull Then
            WorldDraw = True
            Exit Function
        End If

        Dim _XdataExists As Boolean = False
        ' Only FDOTXDataExists sets this, through its ByRef parameter. It starts False and is
        ' never reset, so once set for an entity outside model space it stays True for the rest of
        ' the loop.
        Dim _XdataExists_Input As Boolean = False

        'determine which items to highlight based on the layout of the program window
        'if there are selected pay items then highlight items with those payitems
        'If there are no pay items selected then highlight either entity manager items, measurement items, or pay items based on radio button selection
        Select Case DrawableDisplayState

            Case DrawableState.HighlightObjectsWithSelectedPayItems
                Dim _payitem = ""

                ' The first subitem of each selected row is used as a pay item name. A match, or a
                ' block-entity flag, leaves through Exit Select to the base WorldDraw call at the
                ' end.
                For Each _lvi As ListViewItem In lvPayitems.SelectedItems
                    Try
                        _payitem = _lvi.SubItems(0).Text
                        _XdataExists = FDOTXDataExists(drawable.Id, _XdataExists_Input, _payitem)
                        If _XdataExists_Input Then
                            Exit Select
                        End If

                        If _XdataExists Then
                            Exit Select
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        ' A failure on one row is logged and the loop goes on to the next row.
                        Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Catch ex As Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    End Try

                Next

                ' This is reached only when no selected row matched, or no rows were selected, so
                ' the entity skips base drawing. For example, with rows "A1" and "B2" selected, an
                ' entity whose pay item is "b2" matches on the second row and is drawn normally.
                Return True
            Case DrawableState.HightlightObjectsWithoutPayItems
                ' With no pay item name, the check only asks whether any ZalroRa xdata exists.
                ' Model-space entities that have it skip base drawing; block entities and entities
                ' without it fall through to the base.
                _XdataExists = FDOTXDataExists(drawable.Id, _XdataExists_Input)
                If Not _XdataExists_Input Then
                    If _XdataExists Then
                        Return True
                    End If
                End If

            Case DrawableState.HightlightObjectsWithPayItems
                ' This is the inverse test: model-space entities without ZalroRa xdata skip base
                ' drawing.
                _XdataExists = FDOTXDataExists(drawable.Id, _XdataExists_Input)
                If Not _XdataExists_Input Then
                    If Not _XdataExists Then
                        Return True
                    End If
                End If

            ' Nothing is handled here, so this state and any unlisted state draw every entity
            ' through the base.
            Case DrawableState.ClearHighlight

        End Select

        Return MyBase.WorldDraw(drawable, wd)

    End Function

    ''' <summary>
    ''' Returns True when the entity has ZalroRa xdata and, if PayItemName is given, its pay item
    ''' matches ignoring case. Returns False when the data is missing, nothing matches, or any
    ''' exception occurs; exceptions are logged.
    ''' </summary>
    Public Shared Function FDOTXDataExists(id As ObjectId,
                                           ByRef isBlockEntity As Boolean,
                                           Optional PayItemName As String = "") As Boolean
        Try
            Using trans As Transaction = db.TransactionManager.StartOpenCloseTransaction
                Try
                    Dim ent As Entity = trans.GetObject(id, OpenMode.ForRead)
                    ' BlockName names the owning block table record. Any owner other than model
                    ' space sets the ByRef flag to True.
                    If ent.BlockName.ToUpper.Contains("*MODEL_SPACE") = False Then
                        isBlockEntity = True
                    End If

                    Using entXData As ResultBuffer = ent.GetXDataForApplication("ZalroRa")

                    If entXData IsNot Nothing Then

                        For Each _rb As Autodesk.AutoCAD.DatabaseServices.TypedValue In entXData

                            ' The method returns at the first 1001 entry, so only the first
                            ' application group decides the result. If there is no such entry, the
                            ' loop ends and False is returned.
                            If _rb.TypeCode = 1001 Then

                                If PayItemName <> "" Then
                                    Dim _tmpAttributes As EntityAttributes = New EntityAttributes(True)

                                    ' The full buffer and the requested name are passed to
                                    ' LoadAttributesFromXData, and the loaded PayItem is compared
                                    ' ignoring case: stored "abc" matches requested "ABC".
                                    If String.Equals(_tmpAttributes.LoadAttributesFromXData(entXData, PayItemName).PayItem, PayItemName, StringComparison.OrdinalIgnoreCase) Then
                                        Return True
                                    End If

                                    Return False

                                Else
                                    Return True
                                End If

                            End If

                        Next

                    End If
                    End Using
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Finally
                    ' This Finally runs before any Return in the Try completes, so the transaction
                    ' is committed whether the result is a match, a mismatch or a logged
                    ' exception.
                    trans.Commit()
                End Try


            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

        ' This is reached when there is no ZalroRa xdata or an exception was logged.
        Return False
    End Function


End Class
End Namespace
