Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime

Namespace EntityManager
Module classZoom

    ''' <summary>
    ''' Both corners at the origin mean "zoom to extents". A pCenter away from the origin replaces
    ''' the corners with a window the size of the current view. A dFactor of 0 keeps the view size
    ''' and only moves the centre.
    ''' </summary>
    Public Sub Zoom(ByVal pMin As Point3d, ByVal pMax As Point3d, _
                ByVal pCenter As Point3d, ByVal dFactor As Double)
        Dim acCurDoc As Document = Application.DocumentManager.MdiActiveDocument

        Dim acCurDb As Database = acCurDoc.Database

        ' Use PaperSpace value of CVPORT to determine if you are currently
        ' in a Viewport
        Dim ivport As Integer = Convert.ToInt32(Application.GetSystemVariable("CVPORT")) ' PsVport = 1

        ' Check to see if you are in model space (TileMode=True)
        ' or Paper Space (Tilemode=False)
        If acCurDb.TileMode = True Then
            ' Equals is exact, so a corner that is merely near the origin still counts as a given
            ' window.
            If pMin.Equals(New Point3d) And pMax.Equals(New Point3d) Then
                pMin = acCurDb.Extmin
                pMax = acCurDb.Extmax
            End If
        Else
            ' Not in ModelSpace, so lets check if in a Viewport
            If ivport = 1 Then
                ' you are in a PaperSpace Viewport, let's just do the extents
                If pMin.Equals(New Point3d) And pMax.Equals(New Point3d) Then
                    ' CVPORT 1 in a layout means paper space itself is active, so paper-space
                    ' extents are used.
                    pMin = acCurDb.Pextmin
                    pMax = acCurDb.Pextmax
                End If
            Else
                ' you are in a paperspace Layout, obviously zooming
                ' is bogus because you can't see what other people
                ' did in other Viewports
                ' this is really our only choice if you are in a Layout
                If pMin.Equals(New Point3d) And pMax.Equals(New Point3d) Then
                    pMin = acCurDb.Extmin
                    pMax = acCurDb.Extmax
                End If
            End If
        End If

        ' Start a transaction to update the current view
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

            Using acView As ViewTableRecord = acCurDoc.Editor.GetCurrentView()

                Dim minExt As Extents3d
                Dim acLineBound As Line
                'Translate WCS coordinates to DCS

                Dim matWCS2DCS As Matrix3d
                ' These steps map view coordinates to world: the view-direction plane is moved to
                ' the target and turned by minus the twist. It is inverted below before use.
                matWCS2DCS = Matrix3d.PlaneToWorld(acView.ViewDirection)
                matWCS2DCS = Matrix3d.Displacement(acView.Target - Point3d.Origin) * matWCS2DCS
                matWCS2DCS = Matrix3d.Rotation(-acView.ViewTwist, _
                        acView.ViewDirection, acView.Target) * matWCS2DCS

                ' A pCenter exactly at the origin cannot act as a centre; it falls back to the
                ' corner window.
                If pCenter.DistanceTo(Point3d.Origin) <> 0 Then
                    pMin = New Point3d(pCenter.X - (acView.Width / 2), pCenter.Y - (acView.Height / 2), 0)
                    pMax = New Point3d((acView.Width / 2) + pCenter.X, (acView.Height / 2) + pCenter.Y, 0)
                End If

                ' The temporary line only yields ordered min and max bounds from two corners given
                ' in any order.
                acLineBound = New Line(pMin, pMax)

                minExt = New Extents3d(acLineBound.Bounds.Value.MinPoint, acLineBound.Bounds.Value.MaxPoint)

                Dim sngViewRatio As Double
                sngViewRatio = acView.Width / acView.Height
                matWCS2DCS = matWCS2DCS.Inverse()
                minExt.TransformBy(matWCS2DCS)
                Dim dWidth, sngHeight As Double
                Dim acX2d As Point2d
                If pCenter.DistanceTo(Point3d.Origin) <> 0 Then
                    dWidth = acView.Width
                    sngHeight = acView.Height
                    ' The centre is converted to view coordinates only when dFactor is 0.
                    ' Otherwise it is used as given.
                    If dFactor = 0 Then
                        pCenter = pCenter.TransformBy(matWCS2DCS)
                    End If
                    'Set the Center of the view
                    acX2d = New Point2d(pCenter.X, pCenter.Y)

                Else
                    dWidth = minExt.MaxPoint.X - minExt.MinPoint.X
                    sngHeight = minExt.MaxPoint.Y - minExt.MinPoint.Y
                    'Set the Center of the view
                    acX2d = New Point2d( _
                        (minExt.MaxPoint.X + minExt.MinPoint.X) * 0.5, _
                        (minExt.MaxPoint.Y + minExt.MinPoint.Y) * 0.5)
                End If

                'Check if zoom is in/out
                If dWidth > (sngHeight * sngViewRatio) Then sngHeight = dWidth / sngViewRatio

                ' Height was first widened to fit the view ratio. For example, a 200 by 50 window
                ' in a view with ratio 2 gets height 100, and dFactor 1.1 then sets width 220 and
                ' height 110.
                If dFactor <> 0 Then
                    acView.Height = sngHeight * dFactor
                    acView.Width = dWidth * dFactor
                End If
                acView.CenterPoint = acX2d
                acCurDoc.Editor.SetCurrentView(acView)
            End Using

            ' Commit the changes
            acTrans.Commit()

        End Using
    End Sub


End Module
End Namespace
