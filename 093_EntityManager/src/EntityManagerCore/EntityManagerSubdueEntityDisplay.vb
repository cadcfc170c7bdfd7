' Hides drawing entities on screen according to their pay-item xdata, using one DrawableOverrule
' registered on eighteen entity classes. SubdueEntityDisplay owns the overrule. OverruleOn
' registers it for each class, turns overruling on and regenerates the active document, and
' OverruleOff reverses those steps. During a regen, classDrawableOverrule.WorldDraw reads
' DrawableDisplayState and, in the highlight modes, asks FDOTXDataExists whether the entity
' carries "ZalroRa" xdata. Entities that don't fit the mode end their draw without the base
' WorldDraw, so nothing appears for them, while entities outside model space are drawn normally.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.GraphicsInterface
Namespace EntityManagerCore
Public Class SubdueEntityDisplay : Implements IDisposable
    ''' <summary>
    ''' The single overrule instance registered for every class below; RemoveOverrule needs this
    ''' same instance to take it off again.
    ''' </summary>
    Dim _drawOverrule As classDrawableOverrule = Nothing
    Public Sub New()
        _drawOverrule = New classDrawableOverrule
    End Sub
    Private Sub AddOverrules()
        ' One overrule object for all drawables.
        AddOverrule(RXObject.GetClass(GetType(BlockReference)))
        AddOverrule(RXObject.GetClass(GetType(Circle)))
        AddOverrule(RXObject.GetClass(GetType(Line)))
        AddOverrule(RXObject.GetClass(GetType(Mline)))
        AddOverrule(RXObject.GetClass(GetType(Ellipse)))
        AddOverrule(RXObject.GetClass(GetType(Arc)))
        AddOverrule(RXObject.GetClass(GetType(Polyline)))
        AddOverrule(RXObject.GetClass(GetType(PolygonMesh)))
        AddOverrule(RXObject.GetClass(GetType(DBText)))
        AddOverrule(RXObject.GetClass(GetType(MText)))
        AddOverrule(RXObject.GetClass(GetType(Xline)))
        AddOverrule(RXObject.GetClass(GetType(Ray)))
        AddOverrule(RXObject.GetClass(GetType(Region)))
        AddOverrule(RXObject.GetClass(GetType(Spline)))
        AddOverrule(RXObject.GetClass(GetType(Hatch)))
        AddOverrule(RXObject.GetClass(GetType(DBPoint)))
        AddOverrule(RXObject.GetClass(GetType(Polyline3d)))
        AddOverrule(RXObject.GetClass(GetType(Polyline2d)))
    End Sub
    ''' <summary>
    ''' Registers the shared overrule for one runtime class, and the False argument places it ahead
    ''' of overrules already added for that class rather than at the end. A failure is only logged,
    ''' so the remaining classes in AddOverrules still get registered.
    ''' </summary>
    Private Sub AddOverrule(ByVal aRXClass As RXClass)
        Try
            Overrule.AddOverrule(aRXClass, _drawOverrule, False)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
    Private Sub RemoveOverrules()
        ' One overrule object for all drawables.
        RemoveOverrule(RXObject.GetClass(GetType(BlockReference)))
        RemoveOverrule(RXObject.GetClass(GetType(Circle)))
        RemoveOverrule(RXObject.GetClass(GetType(Line)))
        RemoveOverrule(RXObject.GetClass(GetType(Mline)))
        RemoveOverrule(RXObject.GetClass(GetType(Ellipse)))
        RemoveOverrule(RXObject.GetClass(GetType(Arc)))
        RemoveOverrule(RXObject.GetClass(GetType(Polyline)))
        RemoveOverrule(RXObject.GetClass(GetType(PolygonMesh)))
        RemoveOverrule(RXObject.GetClass(GetType(DBText)))
        RemoveOverrule(RXObject.GetClass(GetType(MText)))
        RemoveOverrule(RXObject.GetClass(GetType(Xline)))
        RemoveOverrule(RXObject.GetClass(GetType(Ray)))
        RemoveOverrule(RXObject.GetClass(GetType(Region)))
        RemoveOverrule(RXObject.GetClass(GetType(Spline)))
        RemoveOverrule(RXObject.GetClass(GetType(Hatch)))
        RemoveOverrule(RXObject.GetClass(GetType(DBPoint)))
        RemoveOverrule(RXObject.GetClass(GetType(Polyline3d)))
        RemoveOverrule(RXObject.GetClass(GetType(Polyline2d)))
    End Sub
    ''' <summary>
    ''' Unregisters the shared overrule from one class; as in AddOverrule, errors are logged and the
    ''' remaining classes are still processed.
    ''' </summary>
    Private Sub RemoveOverrule(ByVal aRXClass As RXClass)
        Try
            Overrule.RemoveOverrule(aRXClass, _drawOverrule)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Registration alone doesn't change the screen: Overrule.Overruling is the process-wide
    ''' switch, and the regen makes WorldDraw run again for the visible entities. This needs an
    ''' active document.
    ''' </summary>
    Public Sub OverruleOn()
        AddOverrules()
        ' Enable them.
        Overrule.Overruling = True
        ' To see the affect you'll need to do a regen.
        Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen()
    End Sub
    Public Sub OverruleOff()
        RemoveOverrules()
        ' To see the affect you'll need to do a regen.
        Overrule.Overruling = False
        Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen()
    End Sub
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue turns later calls into no-ops, and the overrule object is disposed only on
        ' the Dispose() path, not when disposing is False.
        If Not Me.disposedValue Then
            If disposing Then
                _drawOverrule.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class

''' <summary>
''' The drawable overrule shared by all registered classes; for each entity it decides whether the
''' base drawing runs.
''' </summary>
Public Class classDrawableOverrule : Inherits DrawableOverrule
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Returning True without calling MyBase.WorldDraw leaves the entity undrawn, while leaving the
    ''' Select reaches the base call and draws it normally. ClearHighlight and any unlisted state
    ''' therefore always draw.
    ''' </summary>
    Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean

        ' An entity with no database id can't be opened for its xdata, so its draw ends here
        ' without any geometry.
        If drawable.Id.IsNull Then
            Return True
        End If
        Dim isFDOTXData As Boolean = False
        ' Must start False because FDOTXDataExists only ever sets it to True.
        Dim isBlockEntity As Boolean = False
        Select Case DrawableDisplayState
            Case DrawableState.ClearHighlight

            Case DrawableState.HighlightObjectsWithSelectedPayItems

                Dim payitemname As String = ""
                ' Draws the entity if it lies outside model space or its xdata matches any
                ' selected pay item, because Exit Select leaves both the loop and the Select and
                ' reaches the base draw. Example: with "A" and "B" selected and xdata holding "B",
                ' the first pass gets False, the second gets True, and the entity is drawn. With
                ' nothing selected, the loop doesn't run and the entity is hidden.
                For Each lvitem As ListViewItem In lvPayitems.SelectedItems
                    Try
                        payitemname = lvitem.SubItems(0).Text
                        ' An error for one item is logged and the next selected item is tried.
                        isFDOTXData = FDOTXDataExists(drawable.Id, isBlockEntity, payitemname)
                        If isBlockEntity Then Exit Select
                        If isFDOTXData Then Exit Select 'We want to set if there are no objects with PELTELIN XDATA
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    Catch ex As System.Exception
                        Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    End Try
                Next
                ' No selected item matched, so the entity is hidden.
                Return True


            ' Shows only entities without "ZalroRa" xdata; block-level entities skip the test and
            ' are drawn.
            Case DrawableState.HightlightObjectsWithoutPayItems
                isFDOTXData = FDOTXDataExists(drawable.Id, isBlockEntity)
                If isBlockEntity Then Exit Select
                If isFDOTXData Then
                    Return True
                End If
            ' The reverse of the case above: entities lacking the xdata are hidden, those with it
            ' are drawn.
            Case DrawableState.HightlightObjectsWithPayItems
                isFDOTXData = FDOTXDataExists(drawable.Id, isBlockEntity)
                If isBlockEntity Then Exit Select
                If Not isFDOTXData Then Return True
            Case Else

        End Select

        Return MyBase.WorldDraw(drawable, wd)


    End Function 'WorldDraw

    ''' <summary>
    ''' Returns True when the entity has "ZalroRa" xdata. If PayItemName is given, that xdata must
    ''' also hold the same pay item, compared case-insensitively. isBlockEntity is only ever set to
    ''' True here, never reset, so callers must pass False. Any error is logged and counts as no
    ''' xdata.
    ''' </summary>
    Public Shared Function FDOTXDataExists(ByVal id As ObjectId, ByRef isBlockEntity As Boolean, Optional ByVal PayItemName As String = "") As Boolean
        Try
            ' The Finally below commits this transaction on every path, including the early
            ' Returns and after a caught error.
            Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction
                Try
                    ' Open the input entity
                    Dim ent As Entity

                    ent = CType(tr.GetObject(id, OpenMode.ForRead), Entity)
                    ' BlockName is the owning block's name. An entity in paper space or inside a
                    ' block definition, such as one owned by "DOOR", gets isBlockEntity True, and
                    ' the xdata check still runs and returns its answer.
                    If ent.BlockName.ToUpper.Contains("*MODEL_SPACE") = False Then
                        'Since block level entities can access most of the objects in the block, lets not highlight those unless explicitly told to. Entities make blocks.
                        isBlockEntity = True
                    End If

                    Using entbuffer As ResultBuffer = ent.GetXDataForApplication("ZalroRa")
                    ' Nothing means the entity has no xdata registered under this application
                    ' name.
                    If entbuffer Is Nothing Then
                        Return False
                    Else
                        Dim rbIterator As ResultBufferEnumerator = entbuffer.GetEnumerator
                        ' Group code 1001 marks the start of an application's xdata. The first
                        ' such entry decides the result, and if there is none the loop ends and
                        ' the function falls through to the final False.
                        While (rbIterator.MoveNext())
                            ' Within this 'while' block, you have access to the current Typed Value
                            ' using '<iterator>.Current'.
                            If rbIterator.Current.TypeCode = 1001 Then
                                If PayItemName <> "" Then
                                    ' With a pay item name given, the whole buffer goes to
                                    ' LoadAttributesFromXData, and the xdata counts only if the
                                    ' returned PayItem equals the name ignoring case, so "abc"
                                    ' matches "ABC".
                                    Dim attribs As New EntityAttributes(True)
                                    attribs = attribs.LoadAttributesFromXData(entbuffer, PayItemName)
                                    ' PayItem stays Nothing when no pay item of the entity matches.
                                    If String.Equals(attribs.PayItem, PayItemName, StringComparison.OrdinalIgnoreCase) Then
                                        Return True
                                    Else
                                        Return False
                                    End If
                                Else
                                    Return True
                                End If

                            End If
                        End While
                    End If
                    End Using
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Finally
                    tr.Commit()
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        ' Reached after any caught error or when the buffer has no 1001 entry, so both cases read
        ' as no xdata.
        Return False
    End Function 'FDOTXDataExists
End Class
End Namespace
