Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices.Core

Public Class classPLine
    ''' <summary>
    ''' Flattens a 3D polyline onto Z 0 as a simple 2D polyline. The result is not added to any
    ''' database.
    ''' </summary>
    Public Shared Function CreatePolylineFromPolyline3d(poly3d As Polyline3d) As Polyline2d
        Dim resultPoly As Polyline2d = Nothing

        ' Create a 3D point collection to copy our verts to
        Dim vertices As Point3dCollection = New Point3dCollection()

        Using tr As Transaction =
        Application.DocumentManager.MdiActiveDocument.Database.
            TransactionManager.StartTransaction()

            ' Use the vertices of the 3D polyline's to make a Point3dCollection
            ' These are assumed to be in the WCS.
            Dim last As Integer = If(poly3d.Closed, CInt(poly3d.EndParam) - 1, CInt(poly3d.EndParam))
            For i As Integer = CInt(poly3d.StartParam) To last
                Dim pv As Point3d = poly3d.GetPointAtParameter(i)
                vertices.Add(New Point3d(pv.X, pv.Y, 0.0))
            Next

            ' Create a 2D polyline from the Point3dCollection
            resultPoly = New Polyline2d(Poly2dType.SimplePoly, vertices, 0.0, False, 0.0, 0.0, Nothing)

            tr.Commit()
        End Using

        Return resultPoly
    End Function

    ''' <summary>
    ''' The bulge is the tangent of a quarter of the swept angle, so a 90 degree arc gives about
    ''' 0.414. Anything that is not an arc returns 0, a straight segment.
    ''' </summary>
    Public Shared Function BulgeFromCurve(baseCurve As Curve, clockwise As Boolean) As Double
        Dim returnVal As Double = 0.0

        ' Try casting it as an Arc
        Dim arcEntity As Arc = TryCast(baseCurve, Arc)

        ' If it is one...
        If arcEntity IsNot Nothing Then
            ' Get the start angle
            Dim startAngle As Double = 0.0

            ' If the arc starts after 6 o'clock
            If arcEntity.StartAngle > arcEntity.EndAngle Then
                ' Eight times Atan(1) is a full turn. An arc from 350 to 10 degrees starts at -10,
                ' sweeping 20.
                startAngle = arcEntity.StartAngle - (8.0 * Math.Atan(1.0))
            Else
                startAngle = arcEntity.StartAngle
            End If

            ' Calculate the bulge as being the tangent of 1/4 of the 
            ' angle formed by the arc subtended at its centre
            returnVal = Math.Tan((arcEntity.EndAngle - startAngle) / 4.0)

            ' Change the sign of the bulge if going clockwise
            If clockwise Then returnVal = -returnVal
        End If

        Return returnVal
    End Function
End Class
