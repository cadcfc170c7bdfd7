' Projects the cursor onto a curve while the user is being prompted for a point, and draws
' on-screen markers for that projection. GetOffset turns off running object snaps and attaches a
' private point-monitor handler for the duration of one GetPoint prompt. The handler keeps
' PointOnCurve set to the closest point on CurveEntity, and GetOffset returns that stored value
' rather than the picked point. SelectPointOnCurve_PointMonitor is a separate public handler that
' reads its curve from formMLine.AppVars and draws a red connector line and circle, plus a station
' label when that curve is a Civil alignment. The three properties are the state the handlers and
' the caller share, so CurveEntity must be set before GetOffset is called.
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry


Public Class eventPointMonitor

    ''' <summary>
    ''' Last projection written by a monitor handler; it keeps its value between calls, so GetOffset
    ''' can return a projection from earlier cursor movement.
    ''' </summary>
    Private _PointOnCurve As Point3d
    ''' <summary>
    ''' Remembered so the private handler can skip recomputing the projection when the cursor has
    ''' barely moved.
    ''' </summary>
    Private _LastCursorPoint As Point3d
    ''' <summary>
    ''' Curve that the private handler projects onto; while it is Nothing, the handler only records
    ''' the cursor position.
    ''' </summary>
    Private _CurveEntity As Curve

    Public Property PointOnCurve As Point3d
        Get

            Return _PointOnCurve

        End Get
        Set(ByVal value As Point3d)

            _PointOnCurve = value

        End Set
    End Property

    Public Property LastCursorPoint As Point3d
        Get

            Return _LastCursorPoint

        End Get
        Set(ByVal value As Point3d)

            _LastCursorPoint = value

        End Set
    End Property

    Public Property CurveEntity As Curve
        Get

            Return _CurveEntity

        End Get
        Set(ByVal value As Curve)

            _CurveEntity = value

        End Set
    End Property

    Public Function GetOffset() As Point3d

        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        ' OSMODE is saved so the Finally block can restore it; setting it to 0 disables running
        ' snaps for this prompt.
        Dim objOSMODE As Object = Application.GetSystemVariable("OSMODE")
        Application.SetSystemVariable("OSMODE", 0)
        ' The handler must be attached before GetPoint so that cursor movement during the prompt
        ' updates PointOnCurve.
        AddHandler ed.PointMonitor, AddressOf selectOffset_PointMonitor

        Try
            Dim pResult As PromptPointResult = ed.GetPoint(vbCrLf & "Select a point: ")
            ed.WriteMessage(vbCrLf)

            If Not (pResult.Status = PromptStatus.OK) Then

                ' A cancelled or otherwise failed prompt returns (0,0,0), which a caller cannot
                ' tell apart from a real projection at the origin.
                Return New Point3d


            End If

            Return PointOnCurve

        Catch ex As Exception

            Throw ex

        Finally

            ' Runs on normal return and on exceptions alike, so the handler is always detached and
            ' the user's snap settings always come back.
            RemoveHandler ed.PointMonitor, AddressOf selectOffset_PointMonitor
            Application.SetSystemVariable("OSMODE", objOSMODE)

        End Try
    End Function

    Private Sub selectOffset_PointMonitor(sender As Object, e As PointMonitorEventArgs)

        ' For example, a move of 0.0005 units keeps the previous projection unchanged.
        If LastCursorPoint.DistanceTo(e.Context.RawPoint) < 0.001 Then

            Exit Sub

        End If

        LastCursorPoint = e.Context.RawPoint

        If CurveEntity = Nothing Then

            Exit Sub

        End If

        Dim CursorPos As Point3d = e.Context.RawPoint
        ' Passing False means the curve is not extended, so a cursor beyond an end of the curve
        ' projects to that endpoint.
        PointOnCurve = CurveEntity.GetClosestPointTo(CursorPos, False)

    End Sub

    ''' <summary>
    ''' Unlike the private handler, this one uses the snapped ComputedPoint and draws transient
    ''' graphics on every cursor event.
    ''' </summary>
    Public Sub SelectPointOnCurve_PointMonitor(sender As Object, e As PointMonitorEventArgs)

        If e.Context Is Nothing = False Then

            Try

                Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Editor.Document.Database.TransactionManager.StartTransaction

                    ' This local shadows the CurveEntity property and is non-Nothing only when the
                    ' shared curve is an Alignment.
                    Dim CurveEntity = TryCast(formMLine.AppVars.CurveEntity, Autodesk.Civil.DatabaseServices.Alignment)
                    Dim IsAlign = False
                    If CurveEntity Is Nothing = False Then IsAlign = True

                    Dim pointTocheck As Point3d
                    Try
                        pointTocheck = e.Context.ComputedPoint
                        ' If this fails, the exception is swallowed and PointOnCurve keeps its
                        ' previous value.
                        PointOnCurve = formMLine.AppVars.CurveEntity.GetClosestPointTo(pointTocheck, False)
                    Catch

                    End Try

                    ' Gives pixels per drawing unit, so 10 divided by it is 10 pixels expressed in
                    ' units; at 50 pixels per unit the offset is 0.2 and stays the same size on
                    ' screen at any zoom.
                    Dim xy As Point2d = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(e.Context.RawPoint)
                    Dim x_off As Double = 10 / xy.X
                    Dim y_off As Double = 10 / xy.Y

                    Try

                        ' draw text
                        If IsAlign = True Then
                            Try

                            Dim st As Double = 0
                            Dim os As Double = 0

                            ' The station is returned through st by reference; the offset value
                            ' written to os is not used.
                            CurveEntity.StationOffset(pointTocheck.X, pointTocheck.Y, st, os)
                            ' The plus sign is a literal among the digit placeholders, so 1234.5
                            ' becomes "12+34.50".
                            Dim stOffset As String = st.ToString("00+00.00")

                            ' Text String
                            Dim dbText As New DBText
                            dbText.SetDatabaseDefaults()
                            dbText.Color = Autodesk.AutoCAD.Colors.Color.FromColor(Drawing.Color.White)
                            dbText.Position = pointTocheck + New Vector3d(x_off, y_off, 0.0)
                            dbText.TextString = stOffset
                            ' With y_off at 0.2, the text height is 1.2 units.
                            dbText.Height = y_off + 1
                            ' The text is drawn only as viewport geometry, never added to the
                            ' database, so it is disposed right after drawing.
                            e.Context.DrawContext.Geometry.Draw(dbText)
                            dbText.Dispose()
                            Catch
                            End Try

                        End If

                        Dim line As New Line(pointTocheck, PointOnCurve)
                        line.Color = Autodesk.AutoCAD.Colors.Color.FromColor(Drawing.Color.Red)
                        e.Context.DrawContext.Geometry.Draw(line)
                        line.Dispose()

                        ' The radius is x_off, so the circle is about 10 pixels across its radius
                        ' at the current zoom.
                        Dim circle As New Circle(PointOnCurve, Vector3d.ZAxis, x_off)
                        circle.Color = Autodesk.AutoCAD.Colors.Color.FromColor(Drawing.Color.Red)
                        e.Context.DrawContext.Geometry.Draw(circle)
                        circle.Dispose()

                    Catch ex As Exception

                    End Try

                    tr.Commit()

                End Using

            Catch ex As NullReferenceException

            Catch ex As Exception

                Throw ex

            End Try

        End If
    End Sub

End Class
