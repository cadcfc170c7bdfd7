' Tracks the cursor against a curve and finds the nearest point on it while the user picks.
' GetOffset turns object snaps off and attaches a private PointMonitor handler, which keeps
' PointOnCurve updated as the cursor moves. It then prompts for a point and returns the last
' nearest point, not the picked point. SelectPointOnCurve_PointMonitor is a public handler for
' callers to attach. It reads the curve from formMLine.AppVars and draws transient feedback: a red
' line and circle, plus a station label for Civil alignments.
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices

Public Class eventPointMonitor
    Public Property PointOnCurve As Autodesk.AutoCAD.Geometry.Point3d
    Public Property LastCursorPoint As Autodesk.AutoCAD.Geometry.Point3d
    Public Property CurveEntity As Autodesk.AutoCAD.DatabaseServices.Curve
    ''' <summary>
    ''' CurveEntity must be set before calling. Otherwise the handler never updates PointOnCurve,
    ''' and its earlier value is returned.
    ''' </summary>
    Public Function GetOffset() As Point3d

        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim osmode As Object

        osmode = Application.GetSystemVariable("OSMODE")
        ' The previous OSMODE value is restored in Finally, whatever the prompt's outcome.
        Call Application.SetSystemVariable("OSMODE", 0)

        AddHandler ed.PointMonitor, AddressOf selectOffset_PointMonitor

        Try
            Dim ppr As PromptPointResult
            ppr = ed.GetPoint(vbCrLf & "Select a point: ")
            ed.WriteMessage(vbCrLf)

            If ppr.Status <> PromptStatus.OK Then
                ' Nothing for a Point3d gives the default point, with all coordinates zero.
                Return Nothing
            End If

            Return Me.PointOnCurve


        Catch ex As System.Exception
            Throw
        Finally
            RemoveHandler ed.PointMonitor, AddressOf selectOffset_PointMonitor
            Call Application.SetSystemVariable("OSMODE", osmode)
        End Try

    End Function

    Private Sub selectOffset_PointMonitor(sender As Object, e As PointMonitorEventArgs)
        ' Moves under 0.001 units are skipped. LastCursorPoint starts at the origin, so a first
        ' position that close to the origin is ignored too.
        If Not (Me.LastCursorPoint.DistanceTo(e.Context.RawPoint) < 0.001) Then

            Me.LastCursorPoint = e.Context.RawPoint
            If Me.CurveEntity = Nothing Then Return

            Dim CurveEntity As Autodesk.Civil.DatabaseServices.Alignment
            CurveEntity = TryCast(Me.CurveEntity, Autodesk.Civil.DatabaseServices.Alignment)
            Dim localPoint As Autodesk.AutoCAD.Geometry.Point3d = e.Context.RawPoint

            If Not CurveEntity Is Nothing Then   'Is this an alignment?  Alignments show the single line label, others don't
                ' extend is False, so points beyond the curve's ends clamp to the nearest end.
                Me.PointOnCurve = CurveEntity.BaseCurve.GetClosestPointTo(localPoint, False)
            Else
                Me.PointOnCurve = Me.CurveEntity.GetClosestPointTo(localPoint, False)
            End If

        End If
    End Sub
    ''' <summary>
    ''' It works from the curve in formMLine.AppVars, not from this instance's CurveEntity property.
    ''' </summary>
    Public Sub SelectPointOnCurve_PointMonitor(sender As Object, e As PointMonitorEventArgs)
        If e.Context Is Nothing Then Return

        ' NullReferenceException is swallowed, so a missing document or curve never breaks cursor
        ' tracking. Other exceptions propagate.
        Try
            Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim db As Database = ed.Document.Database

            'Start a transaction in the database
            Using tr As Transaction = db.TransactionManager.StartTransaction()

                Dim retPoint As Point3d

                'Determine if this is an alignment
                Dim CurveEntity As Autodesk.Civil.DatabaseServices.Alignment
                CurveEntity = TryCast(formMLine.AppVars.CurveEntity, Autodesk.Civil.DatabaseServices.Alignment)
                Dim bAlign As Boolean = False
                If Not CurveEntity Is Nothing Then bAlign = True

                Try
                    retPoint = e.Context.ComputedPoint
                    ' If this fails, PointOnCurve keeps its previous value and the graphics still
                    ' draw toward it.
                    Me.PointOnCurve = formMLine.AppVars.CurveEntity.GetClosestPointTo(retPoint, False)
                Catch
                End Try

                Dim Pixels As Autodesk.AutoCAD.Geometry.Point2d = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(e.Context.RawPoint)

                ' Converts 10 pixels to drawing units. At 20 pixels per unit this gives 0.5 units,
                ' so the marker stays the same size on screen at any zoom.
                Dim widthPix As Double = 10.0 / Pixels.X
                Dim heightPix As Double = 10.0 / Pixels.Y

                Try
                    'if this is an alignment, get the location along its up/down
                    If bAlign Then
                        Try
                        Dim station As Double = 0
                        Dim offset As Double = 0
                        ' StationOffset fills station and offset by reference. Only the station is
                        ' shown.
                        CurveEntity.StationOffset(retPoint.X, retPoint.Y, station, offset)
                        ' The plus sign is a literal in the format. For example, 1234.5 gives
                        ' "12+34.50".
                        Dim strStation As String = station.ToString("00+00.00")

                        Dim txt As New DBText()
                        txt.SetDatabaseDefaults()
                        txt.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White)
                        ' The label sits 10 pixels right of and above the cursor.
                        txt.Position = retPoint + New Vector3d(widthPix, heightPix, 0)
                        txt.TextString = strStation
                        txt.Height = heightPix + 1
                        e.Context.DrawContext.Geometry.Draw(txt)
                        ' Transient entities are only drawn and never added to the database, so
                        ' each one is disposed right after drawing.
                        txt.Dispose()
                        Catch
                        End Try
                    End If

                    'Point to Point Line
                    Dim line As New Line(retPoint, Me.PointOnCurve)
                    line.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red)
                    e.Context.DrawContext.Geometry.Draw(line)
                    line.Dispose()

                    'Graphic
                    Dim circle As New Circle(Me.PointOnCurve, Autodesk.AutoCAD.Geometry.Vector3d.ZAxis, widthPix)
                    circle.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red)
                    e.Context.DrawContext.Geometry.Draw(circle)
                    circle.Dispose()


                Catch ex As System.Exception
                End Try

                tr.Commit()
            End Using

        Catch ex As NullReferenceException
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub


End Class
