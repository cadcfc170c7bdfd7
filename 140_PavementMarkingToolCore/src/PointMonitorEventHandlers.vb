' Lets the user pick a point held to a curve. While the point prompt is active, a PointMonitor
' handler moves each cursor position to the nearest point on the curve and draws a red line and
' circle there as feedback. GetPointOnCurve stores the curve and attaches the handler for the
' length of one GetPoint prompt. It then returns the last computed curve point, kept in the
' fields, rather than the raw point the user clicked.
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports ACApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Public Class PointMonitorEventHandlers
    Private _curveEntity As Curve = Nothing
    Private _pointOnCurve As Point3d = Nothing
    Private _lastCursorPoint As Point3d = Nothing

    Public Property CurveEntity() As Curve
        Get
            Return _curveEntity
        End Get
        Set(ByVal value As Curve)
            _curveEntity = value
        End Set
    End Property

    Public Property PointOnCurve() As Point3d
        Get
            Return _pointOnCurve
        End Get
        Set(ByVal value As Point3d)
            _pointOnCurve = value
        End Set
    End Property

    Public Property LastCursorPoint() As Point3d
        Get
            Return _lastCursorPoint
        End Get
        Set(ByVal value As Point3d)
            _lastCursorPoint = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the origin when curveEntity is Nothing or the prompt is not accepted, because
    ''' Nothing converts to the default value of the Point3d structure.
    ''' </summary>
    Public Function GetPointOnCurve(ByVal curveEntity As Curve) As Point3d
        If curveEntity IsNot Nothing Then
            _curveEntity = curveEntity

            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = ACApp.DocumentManager.MdiActiveDocument
            Dim ed As Editor = doc.Editor

            Dim osModeCurrent As Object = ACApp.GetSystemVariable("OSMODE")
            ' Object snaps are turned off so the raw cursor, not a snapped location, drives the
            ' closest-point calculation. The previous value is put back after the prompt.
            ACApp.SetSystemVariable("OSMODE", 0)

            AddHandler ed.PointMonitor, New PointMonitorEventHandler(AddressOf selectPointOnCurve_PointMonitor)
            Dim ppr As PromptPointResult = ed.GetPoint(vbCrLf & "Select a point: ")
            ed.WriteMessage(vbCrLf)
            RemoveHandler ed.PointMonitor, New PointMonitorEventHandler(AddressOf selectPointOnCurve_PointMonitor)

            ACApp.SetSystemVariable("OSMODE", osModeCurrent)

            If ppr.Status <> PromptStatus.OK Then
                Return Nothing
            End If

            Return _pointOnCurve
        End If
    End Function

    Private Sub selectPointOnCurve_PointMonitor(ByVal sender As Object, ByVal e As PointMonitorEventArgs)
        ' A move of less than 0.001 units counts as the same position, so the cached points are
        ' redrawn without recomputing the closest point. In this branch the circle radius is a
        ' tenth of the cursor-to-curve distance, for example 0.5 for a 5 unit gap.
        If _lastCursorPoint.DistanceTo(e.Context.RawPoint) < 0.001 Then
            e.Context.DrawContext.Geometry.WorldLine(_lastCursorPoint, _pointOnCurve)
            e.Context.DrawContext.Geometry.Circle(_pointOnCurve, _pointOnCurve.DistanceTo(_lastCursorPoint) / 10, Vector3d.ZAxis)
        Else
            _lastCursorPoint = e.Context.RawPoint
            If _curveEntity <> Nothing Then
                Dim pickedPoint As Point3d = e.Context.RawPoint
                ' extend is False, so the point stays on the curve itself and is not projected
                ' onto its extension past an end.
                _pointOnCurve = _curveEntity.GetClosestPointTo(pickedPoint, False)

                ' Turns 10 pixels into drawing units so the marker keeps a steady screen size. At
                ' 40 pixels per unit, the radius is 10/40 = 0.25 units.
                Dim vport As Point2d = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(_pointOnCurve)
                Dim gsView As Double = 10.0 / vport.X
                Dim gsy As Double = 10.0 / vport.Y

                Dim pointerline As New Autodesk.AutoCAD.DatabaseServices.Line(pickedPoint, _pointOnCurve)
                pointerline.Color = Color.FromColor(System.Drawing.Color.Red)
                e.Context.DrawContext.Geometry.Draw(pointerline)
                pointerline.Dispose()
                Dim circleOnCurve As New Autodesk.AutoCAD.DatabaseServices.Circle(_pointOnCurve, Vector3d.ZAxis, gsView)
                circleOnCurve.Color = Color.FromColor(System.Drawing.Color.Red)
                e.Context.DrawContext.Geometry.Draw(circleOnCurve)
                circleOnCurve.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tracks the closest point on the curve the same way as the handler above, but draws no
    ''' feedback.
    ''' </summary>
    Private Sub selectOffset_PointMonitor(ByVal sender As Object, ByVal e As PointMonitorEventArgs)
        If _lastCursorPoint.DistanceTo(e.Context.RawPoint) >= 0.001 Then
            _lastCursorPoint = e.Context.RawPoint
            If _curveEntity <> Nothing Then
                Dim pickedPoint As Point3d = e.Context.RawPoint
                _pointOnCurve = _curveEntity.GetClosestPointTo(pickedPoint, False)
            End If
        End If
    End Sub

    Public Sub New()
    End Sub
End Class
