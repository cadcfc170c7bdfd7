' Converts AutoCAD curves into 2D polylines. CurveToPolyline turns a curve into a two-vertex
' lightweight polyline and uses BulgeFromCurve so an arc keeps its curvature.
' CreatePolylineFromPolyline3d flattens a 3D polyline's vertices into a Polyline2d at elevation 0.
' Neither method adds its result to a database.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices

Public Class Pline

    Public Shared Function CurveToPolyline(baseCurve As Curve) As Polyline

        Dim returnPolyline As Polyline = New Polyline
        Dim pl As Plane = New Plane

        Using tranDrawPl = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Try

                ' Only the start and end points are used. An arc becomes one bulged segment, and
                ' any other curve becomes the straight segment between its ends.
                returnPolyline.AddVertexAt(returnPolyline.NumberOfVertices,
                         baseCurve.StartPoint.Convert2d(pl),
                         BulgeFromCurve(baseCurve, False), 0, 0)

                returnPolyline.AddVertexAt(returnPolyline.NumberOfVertices,
                         baseCurve.EndPoint.Convert2d(pl),
                         0, 0, 0)
            Catch ex1 As CivilException
                Throw New System.Exception("Unable to convert object to polyline: " + ex1.Message)
            Catch ex2 As Autodesk.AutoCAD.Runtime.Exception
                Throw New System.Exception("Unable to convert object to polyline: " + ex2.Message)
            Catch ex3 As System.Exception
                Throw New System.Exception("Unable to convert object to polyline: " + ex3.Message)
            Finally
                Call tranDrawPl.Commit()
            End Try

        End Using

        Return returnPolyline

    End Function

    Public Shared Function CreatePolylineFromPolyline3d(poly3d As Polyline3d) As Polyline2d

        Dim boundaryPoly As Polyline2d = Nothing
        Dim pt3ds As New Point3dCollection

        Using tranTinHull As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()

            ' On a closed polyline the last parameter returns to the first vertex, so that
            ' parameter is skipped. For example, an open 4-vertex polyline uses parameters 0 to 3,
            ' and a closed one has EndParam 4 but still stops at 3.
            Dim last As Integer = If(poly3d.Closed, CInt(poly3d.EndParam) - 1, CInt(poly3d.EndParam))
            For i As Integer = CInt(poly3d.StartParam) To last
                'add the points to a point3dcollection and convert it into a polyline2d.
                Dim vertex3d As Point3d = poly3d.GetPointAtParameter(i)
                pt3ds.Add(New Point3d(vertex3d.X, vertex3d.Y, 0))
            Next

            ' Closed is passed as False, so a closed source comes back as an open Polyline2d with
            ' no bulges or widths.
            boundaryPoly = New Polyline2d(Poly2dType.SimplePoly, pt3ds, 0, False, 0, 0, Nothing)

            Call tranTinHull.Commit()

        End Using

        Return boundaryPoly

    End Function

    Private Shared Function BulgeFromCurve(baseCurve As Curve, clockwise As Boolean) As Double

        Dim fltBulge As Double = 0

        If TypeOf baseCurve Is Arc Then
            Dim tmpArc As Arc = baseCurve
            Dim fltStartAng, fltEndAng As Double

            ' When the arc crosses angle 0, 2π (8·atan 1) is subtracted from the start so the
            ' sweep is positive. For example, start 350° and end 10° gives a 20° sweep and a bulge
            ' of tan(5°) ≈ 0.0875.
            If tmpArc.StartAngle > tmpArc.EndAngle Then
                fltStartAng = tmpArc.StartAngle - 8 * Math.Atan(1)
            Else
                fltStartAng = tmpArc.StartAngle
            End If

            fltEndAng = tmpArc.EndAngle

            ' The bulge is the tangent of a quarter of the included angle, so a semicircle from 0
            ' to π gives a bulge of 1.
            fltBulge = Math.Tan((fltEndAng - fltStartAng) / 4)

            If clockwise = True Then
                fltBulge = -fltBulge
            End If


        End If

        ' Any curve that is not an Arc keeps bulge 0, which is a straight segment.
        BulgeFromCurve = fltBulge

    End Function

End Class
