' Lets the user pick a point on a curve while live cursor feedback shows where the pick will land.
' GetPointOnCurve stores the curve and attaches a point monitor. On each cursor move, that monitor
' draws a red line to the nearest point on the curve, a red circle there and, for an alignment,
' the station; the method then returns the nearest point to the pick. GetOffset attaches a lighter
' monitor that only updates PointOnCurve from the raw cursor and returns that value. CurveEntity
' must therefore already be set, either by GetPointOnCurve or through the property. Both methods
' detach their handler in a Finally block.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Public Class PointMonitorEventHandlers
    'Provides user-selection tools to trace from selected points
#Region "Point Monitor Helpers"
    ''' <summary>
    ''' Curve that both monitors project the cursor onto; shared with the two Get methods.
    ''' </summary>
    Private _curveEntity As Curve = Nothing
    ''' <summary>
    ''' Closest point last computed on the curve. Nothing here gives the origin, because Point3d is
    ''' a structure.
    ''' </summary>
    Private _pointOnCurve As Point3d = Nothing
    ''' <summary>
    ''' Starts at the origin, so the first offset-monitor event 0.001 or more away from it updates
    ''' the state.
    ''' </summary>
    Dim _lastCursorPoint As Point3d = Nothing

    Public Property CurveEntity As Curve
        Get
            Return _curveEntity
        End Get
        Set(value As Curve)
            _curveEntity = value
        End Set
    End Property

    Public Property PointOnCurve As Point3d
        Get
            Return _pointOnCurve
        End Get
        Set(value As Point3d)
            _pointOnCurve = value
        End Set
    End Property

    Public Property LastCursorPoint As Point3d
        Get
            Return _lastCursorPoint
        End Get
        Set(value As Point3d)
            _lastCursorPoint = value
        End Set
    End Property
#End Region

#Region "Select points"

    'this overload allows a point to be generated on a curve 
    'so that the station can be calculated.
    Public Function GetPointOnCurve(ByVal curveEntity As Curve) As Point3d
        ' With no curve the method returns Nothing, which for Point3d is the origin.
        If Not curveEntity Is Nothing Then
            _curveEntity = curveEntity
            Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim curdb As Database = ed.Document.Database

            'start the transaction
            Try
                Using curdb.TransactionManager.StartTransaction()
                    ' Attached before the prompt so the preview runs while the cursor moves. The
                    ' Finally block detaches it on every exit, and a new delegate to the same
                    ' instance and method still matches the attached one.
                    AddHandler ed.PointMonitor, New PointMonitorEventHandler(AddressOf SelectPointOnCurve_PointMonitor)

                    Dim ppr As PromptPointResult = ed.GetPoint(vbCrLf & "Select a point: ")
                    ed.WriteMessage(vbCrLf)

                    'set the point on the curve that the user picks
                    _pointOnCurve = curveEntity.GetClosestPointTo(ppr.Value, False)
                    ' The projection is computed and stored before the status is checked; on a
                    ' cancelled pick the method returns the origin. With extend False, the
                    ' projection stays on the curve itself rather than its extension.
                    If ppr.Status <> PromptStatus.OK Then
                        Return Nothing
                    Else
                        Return _pointOnCurve
                    End If
                End Using
            Catch ex As Exception
                Throw ex
            Finally
                RemoveHandler ed.PointMonitor, New PointMonitorEventHandler(AddressOf SelectPointOnCurve_PointMonitor)
            End Try
        End If
        Return Nothing
    End Function

    Public Function GetOffset() As Point3d
        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim osSaved As Object = Core.Application.GetSystemVariable("OSMODE")
        ' Running object snaps are switched off for this prompt, and the saved value is restored
        ' in Finally whether the pick succeeds, is cancelled or throws.
        Core.Application.SetSystemVariable("OSMODE", 0)
        AddHandler ed.PointMonitor, New PointMonitorEventHandler(AddressOf selectOffset_PointMonitor)

        Try

            Dim ppr As PromptPointResult = ed.GetPoint(vbCrLf & "Select a point: ")
            ed.WriteMessage(vbCrLf)

            If ppr.Status <> PromptStatus.OK Then
                Return Nothing
            Else
                ' Returns the point the monitor last projected from the raw cursor, not ppr.Value.
                ' Without a CurveEntity, this is whatever PointOnCurve already held.
                Return _pointOnCurve
            End If
        Catch ex As Exception
            Throw ex
        Finally
            RemoveHandler ed.PointMonitor, New PointMonitorEventHandler(AddressOf selectOffset_PointMonitor)
            Core.Application.SetSystemVariable("OSMODE", osSaved)
        End Try
    End Function

    'Selection Point Monitor for traversing along a curve monitor
    Private Sub SelectPointOnCurve_PointMonitor(ByVal sender As Object, ByVal e As PointMonitorEventArgs)
        Dim mousePoint As Point3d = Nothing
        ' Monitor events that have no input context are ignored.
        If Not e.Context Is Nothing Then
            ' A null reference anywhere in the update is dropped silently, so the feedback just
            ' misses that event; any other exception is rethrown.
            Try
                Using tr As Transaction = Core.Application.DocumentManager.MdiActiveDocument.Editor.Document.Database.TransactionManager.StartTransaction()
                    ' Only an alignment gets a station label; any other curve gets just the line
                    ' and circle.
                    Dim align As Autodesk.Civil.DatabaseServices.Alignment = TryCast(Me.CurveEntity, Autodesk.Civil.DatabaseServices.Alignment)
                    Dim isAlignment As Boolean = False
                    If Not align Is Nothing Then
                        isAlignment = True
                    End If

                    Try
                        ' If reading the cursor or projecting fails, mousePoint stays at the
                        ' origin and PointOnCurve keeps its previous value.
                        mousePoint = e.Context.ComputedPoint
                        Me.PointOnCurve = Me.CurveEntity.GetClosestPointTo(mousePoint, False)
                    Catch

                    End Try
                    ' GetNumPixelsInUnitSquare gives pixels per drawing unit, so 10 divided by it
                    ' converts a 10-pixel size into drawing units. For example, 5 pixels per unit
                    ' gives 2 units, which keeps the marker the same screen size at any zoom.
                    Dim squarePixels As Point2d = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(e.Context.RawPoint)
                    Dim textWidth As Double = 10 / squarePixels.X '10 pixels
                    Dim textHeight As Double = 10 / squarePixels.Y '10 pixels

                    Try
                        If isAlignment = True Then
                            Dim station As Double = 0.0, offset As Double = 0.0
                            ' StationOffset fills in station and offset from the cursor's X and Y;
                            ' only the station is shown.
                            align.StationOffset(mousePoint.X, mousePoint.Y, station, offset)
                            ' Custom format with a literal plus; for example, 1234.5 formats as
                            ' 12+34.50.
                            Dim formattedStation As String = station.ToString("00+00.00")
                            Dim dbText As New DBText
                            dbText.SetDatabaseDefaults()
                            dbText.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White)
                            ' The label sits 10 pixels right of and above the cursor, with a
                            ' height of that 10-pixel size plus one drawing unit.
                            dbText.Position = mousePoint + New Vector3d(textWidth, textHeight, 0)
                            dbText.TextString = formattedStation
                            dbText.Height = textHeight + 1
                            ' Geometry drawn through the monitor context is transient, so the
                            ' temporary text is disposed at once and is never added to the
                            ' drawing.
                            e.Context.DrawContext.Geometry.Draw(dbText)
                            dbText.Dispose()
                        End If
                    Catch
                        'no station here, still draw the marker
                    End Try

                    Try
                        ' The line joins the cursor to its projection on the curve, and the circle
                        ' drawn at the projection has the 10-pixel width as its radius.
                        Dim line As Line = New Line(mousePoint, Me.PointOnCurve)
                        line.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red)
                        'Draw the line
                        e.Context.DrawContext.Geometry.Draw(line)
                        line.Dispose()

                        Dim circ As New Circle(Me.PointOnCurve, Vector3d.ZAxis, textWidth)
                        circ.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red)
                        e.Context.DrawContext.Geometry.Draw(circ)
                        circ.Dispose()

                    Catch ex As Exception
                        'just go on...
                    End Try
                    tr.Commit()
                End Using
            Catch exception As NullReferenceException

                'Just leave it alone...
            Catch ex As Exception

                Throw ex

            End Try
        End If
    End Sub

    Private Sub selectOffset_PointMonitor(ByVal sender As Object, ByVal e As PointMonitorEventArgs)
        ' Recomputes only when the raw cursor has moved at least 0.001 drawing units since the
        ' last update.
        If _lastCursorPoint.DistanceTo(e.Context.RawPoint) >= 0.001 Then
            _lastCursorPoint = e.Context.RawPoint
            ' Without a curve, only the last cursor point is tracked.
            If Not _curveEntity Is Nothing Then
                Dim mousePoint As Point3d = e.Context.RawPoint
                _pointOnCurve = _curveEntity.GetClosestPointTo(mousePoint, False)
            End If
        End If
    End Sub

#End Region

End Class
