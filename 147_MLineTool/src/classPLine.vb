' Provides polyline geometry helpers. One copies a 3D polyline's vertices onto Z=0 as a new 2D
' polyline that is not added to the database. The other computes a bulge value from a circular
' arc.
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Public Class classPLine
    Public Shared Function CreatePolylineFromPolyline3d(poly3d As Polyline3d) As Polyline2d
        Dim NewPoly As Polyline2d = Nothing

        Dim newVertices As Point3dCollection = New Point3dCollection

        Using tx As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            ' Vertices sit at whole-number parameters. On a closed polyline the end parameter
            ' repeats the start vertex, so it is skipped. For example, four closed vertices give 0
            ' to 3.
            For i As Integer = CInt(poly3d.StartParam) To If(poly3d.Closed, CInt(poly3d.EndParam) - 1, CInt(poly3d.EndParam))
                Dim v As Point3d = poly3d.GetPointAtParameter(i)
                newVertices.Add(New Point3d(v.X, v.Y, 0))
            Next

            NewPoly = New Polyline2d(Poly2dType.SimplePoly, newVertices, 0, False, 0.0, 0.0, Nothing)

            tx.Commit()
        End Using

        Return NewPoly
    End Function

    Public Shared Function BulgeFromCurve(baseCurve As Curve, clockwise As Boolean) As Double
        Dim result As Double = 0.0
        Dim circArc As Arc = TryCast(baseCurve, Arc)
        If Not circArc Is Nothing Then
            Dim arcStartAngle As Double = 0.0
            If (circArc.StartAngle > circArc.EndAngle) Then
                ' 8*Atan(1) is 2π, so an arc crossing angle zero gets a negative start and a
                ' positive sweep. The bulge is tan(sweep/4), so a half circle gives 1.
                arcStartAngle = circArc.StartAngle - (8 * Math.Atan(1))
            Else
                arcStartAngle = circArc.StartAngle
            End If
            result = Math.Tan((circArc.EndAngle - arcStartAngle) / 4)
            If clockwise Then
                result = -result
            End If
        End If
        Return result
    End Function
End Class
