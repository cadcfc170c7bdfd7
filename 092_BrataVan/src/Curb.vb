''' <summary>
''' Builds a curb cross-section for a corridor subassembly derived from SATemplate, with an optional
''' base layer below it. GetInputParametersImplement registers the insertion point, curb type, base
''' sizes and every point, link and shape code, each with a default. DrawImplement reads those
''' values back and falls back to the same defaults when a lookup throws. It picks one of two
''' dimension sets by curb type, places five curb points starting from either the flowline or the
''' back of curb, and closes them into a link loop and shape. When the base depth is nonzero it also
''' adds a four-point base shape hanging from the curb bottom, and the Side parameter mirrors every
''' horizontal step.
''' </summary>
Public Class Curb

    Inherits SATemplate

    Private Const SideDefault As Integer = 0
    Private Const InsertionPointDefault As Integer = 0
    Private Const CurbTypeDefault As Integer = 0

    ''' <summary>
    ''' A base depth of zero turns the base off entirely: no base points, links or shape are drawn,
    ''' and the curb's bottom link carries the datum code instead.
    ''' </summary>
    Private Const BaseDepthDefault As Double = 0.667
    Private Const BaseExtensionDefault As Double = 0.333

    ''' <summary>
    ''' These are instance fields rather than constants because their values come from the ElsaNo
    ''' code tables. DrawImplement falls back to them when a string parameter cannot be read, and
    ''' they match the values registered in GetInputParametersImplement. By default the bottom
    ''' inside and bottom outside points share one code.
    ''' </summary>
    Private CodePointFlowLineDefault As String = ElsaNo.CodesSpecific.Codes.Flowline_Gutter.Code
    Private CodePointFaceDefault As String = ElsaNo.CodesSpecific.Codes.Face_Curb.Code
    Private CodePointBackDefault As String = ElsaNo.CodesSpecific.Codes.BackCurb.Code
    Private CodePointBottomInsideDefault As String = ElsaNo.CodesSpecific.Codes.BottomCurb.Code
    Private CodePointBottomOutsideDefault As String = ElsaNo.CodesSpecific.Codes.BottomCurb.Code
    Private CodeLinkTopDefault As String = ElsaNo.CodesSpecific.Codes.TopCurb.Code
    Private CodeShapeCurbDefault As String = ElsaNo.CodesSpecific.Codes.Curb.Code
    Private CodePointBottomInsideBaseDefault As String = ElsaNo.CodesSpecific.Codes.Base_Inside.Code
    Private CodePointBottomOutsideBaseDefault As String = ElsaNo.CodesSpecific.Codes.Base_Outside.Code
    Private CodeLinkDatumDefault As String = ElsaNo.CodesSpecific.Codes.Datum.Code
    Private CodeShapeBaseDefault As String = ElsaNo.CodesSpecific.Codes.Base.Code

    Protected Overrides Sub GetInputParametersImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)

        MyBase.GetInputParametersImplement(corridorState)

        With corridorState.ParamsLong
            .Add("InsertionPoint", InsertionPointDefault)
            .Add("CurbType", CurbTypeDefault)
        End With
        With corridorState.ParamsDouble
            .Add("BaseDepth", BaseDepthDefault)
            .Add("BaseExtension", BaseExtensionDefault)
        End With
        With corridorState.ParamsString
            ' String parameters are registered from the same code sources as the default fields,
            ' so a missing parameter and an untouched one yield the same code.
            .Add("CodePointFlowLine", ElsaNo.CodesSpecific.Codes.Flowline_Gutter.Code)
            .Add("CodePointFace", ElsaNo.CodesSpecific.Codes.Face_Curb.Code)
            .Add("CodePointBack", ElsaNo.CodesSpecific.Codes.BackCurb.Code)
            .Add("CodePointBottomInside", ElsaNo.CodesSpecific.Codes.BottomCurb.Code)
            .Add("CodePointBottomOutside", ElsaNo.CodesSpecific.Codes.BottomCurb.Code)
            .Add("CodePointBottomInsideBase", ElsaNo.CodesSpecific.Codes.Base_Inside.Code)
            .Add("CodePointBottomOutsideBase", ElsaNo.CodesSpecific.Codes.Base_Outside.Code)
            .Add("CodeLinkTop", ElsaNo.CodesSpecific.Codes.TopCurb.Code)
            .Add("CodeLinkDatum", ElsaNo.CodesSpecific.Codes.Datum.Code)
            .Add("CodeShapeCurb", ElsaNo.CodesSpecific.Codes.Curb.Code)
            .Add("CodeShapeBase", ElsaNo.CodesSpecific.Codes.Base.Code)
        End With

    End Sub

    ''' <summary>
    ''' Reads every parameter, chooses the dimensions, then draws according to the insertion point.
    ''' Both insertion cases share the link order and code placement and differ only in which point
    ''' is the anchor.
    ''' </summary>
    Protected Overrides Sub DrawImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)

        Dim Points = corridorState.Points
        Dim Links = corridorState.Links
        Dim Shapes = corridorState.Shapes

        Dim ParamsLong = corridorState.ParamsLong
        Dim ParamsDouble = corridorState.ParamsDouble
        Dim ParamsString = corridorState.ParamsString

        Dim side As Integer
        ' Every parameter read below follows one pattern: if Value throws, for instance because
        ' the key is absent, the matching default is used, so a failed read does not abort
        ' drawing.
        Try
            side = ParamsLong.Value("Side")
        Catch ex As System.Exception
            side = SideDefault
        End Try
        Dim insertionPoint As Integer
        Try
            insertionPoint = ParamsLong.Value("InsertionPoint")
        Catch ex As System.Exception
            insertionPoint = InsertionPointDefault
        End Try
        Dim curbType As Integer
        Try
            curbType = ParamsLong.Value("CurbType")
        Catch ex As System.Exception
            curbType = CurbTypeDefault
        End Try

        ' topIn is the sign applied to every horizontal step. Side 1 gives -1 and mirrors the
        ' section, and any other value gives +1. For example, a bottom width of 0.75 moves the
        ' next point to offset +0.75 on the default side and to -0.75 when Side is 1.
        Dim topIn As Double
        If side = 1 Then
            topIn = -1
        Else
            topIn = 1
        End If

        Dim baseDepth As Double
        Try
            baseDepth = ParamsDouble.Value("BaseDepth")
        Catch ex As System.Exception
            baseDepth = BaseDepthDefault
        End Try
        Dim baseExtension As Double
        Try
            baseExtension = ParamsDouble.Value("BaseExtension")
        Catch ex As System.Exception
            baseExtension = BaseExtensionDefault
        End Try

        Dim codePointFlowLine As String
        Try
            codePointFlowLine = ParamsString.Value("CodePointFlowLine")
        Catch ex As System.Exception
            codePointFlowLine = CodePointFlowLineDefault
        End Try
        Dim codePointFace As String
        Try
            codePointFace = ParamsString.Value("CodePointFace")
        Catch ex As System.Exception
            codePointFace = CodePointFaceDefault
        End Try
        Dim codePointBack As String
        Try
            codePointBack = ParamsString.Value("CodePointBack")
        Catch ex As System.Exception
            codePointBack = CodePointBackDefault
        End Try
        Dim codePointBottomInside As String
        Try
            codePointBottomInside = ParamsString.Value("CodePointBottomInside")
        Catch ex As System.Exception
            codePointBottomInside = CodePointBottomInsideDefault
        End Try
        Dim codePointBottomOutside As String
        Try
            codePointBottomOutside = ParamsString.Value("CodePointBottomOutside")
        Catch ex As System.Exception
            codePointBottomOutside = CodePointBottomOutsideDefault
        End Try
        Dim codePointBottomInsideBase As String
        Try
            codePointBottomInsideBase = ParamsString.Value("CodePointBottomInsideBase")
        Catch ex As System.Exception
            codePointBottomInsideBase = CodePointBottomInsideBaseDefault
        End Try
        Dim codePointBottomOutsideBase As String
        Try
            codePointBottomOutsideBase = ParamsString.Value("CodePointBottomOutsideBase")
        Catch ex As System.Exception
            codePointBottomOutsideBase = CodePointBottomOutsideBaseDefault
        End Try
        Dim codeLinkTop As String
        Try
            codeLinkTop = ParamsString.Value("CodeLinkTop")
        Catch ex As System.Exception
            codeLinkTop = CodeLinkTopDefault
        End Try
        Dim codeLinkDatum As String
        Try
            codeLinkDatum = ParamsString.Value("CodeLinkDatum")
        Catch ex As System.Exception
            codeLinkDatum = CodeLinkDatumDefault
        End Try
        Dim codeShapeCurb As String
        Try
            codeShapeCurb = ParamsString.Value("CodeShapeCurb")
        Catch ex As System.Exception
            codeShapeCurb = CodeShapeCurbDefault
        End Try
        Dim codeShapeBase As String
        Try
            codeShapeBase = ParamsString.Value("CodeShapeBase")
        Catch ex As System.Exception
            codeShapeBase = CodeShapeBaseDefault
        End Try

        Dim doc As Autodesk.AutoCAD.DatabaseServices.Database
        doc = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
        Dim tM As Autodesk.AutoCAD.DatabaseServices.TransactionManager
        tM = doc.TransactionManager

        ' The curb arrays hold five points and five links that form a closed loop. The base arrays
        ' hold four of each and stay unset when the base depth is zero.
        Dim curbPoints(4) As Autodesk.Civil.DatabaseServices.Point
        Dim curbLinks(4) As Autodesk.Civil.DatabaseServices.Link
        Dim basePoints(3) As Autodesk.Civil.DatabaseServices.Point
        Dim baseLinks(3) As Autodesk.Civil.DatabaseServices.Link

        Dim dims As CurbDimensions

        ' Dimensions are written in twelfths. Any curbType other than 0 or 1 leaves every field of
        ' dims at zero, because the structure starts zeroed.
        Select Case curbType
            Case 0
                dims.Front = 13 / 12
                dims.Bottom = 9 / 12
                dims.Back = 18 / 12
                dims.Top = 9 / 12
                dims.TopDep = 3 / 12
                dims.Face = 5 / 12
            Case 1
                dims.Front = 12 / 12
                dims.Bottom = 8 / 12
                dims.Back = 18 / 12
                dims.Top = 6 / 12
                dims.TopDep = 0 / 12
                dims.Face = 6 / 12
        End Select

        Select Case insertionPoint
            Case 0
                ' Insertion point 0 anchors the flowline at (0,0), then walks down the front,
                ' across the bottom, up the back, and back over the top to the face. With curbType
                ' 0 and topIn +1 this gives flowline (0,0), bottom inside (0,-1.083), bottom
                ' outside (0.75,-1.083), back (0.75,0.417) and face (0,0.167).
                curbPoints(0) = Points.Add(0, 0, ElsaNo.FDOTSAUtilities.FormatCodes(codePointFlowLine, ","))
                curbPoints(1) = Points.Add(curbPoints(0).Offset, curbPoints(0).Elevation - dims.Front, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomInside, ","))
                curbPoints(2) = Points.Add(curbPoints(1).Offset + dims.Bottom * topIn, curbPoints(1).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomOutside, ","))
                curbPoints(3) = Points.Add(curbPoints(2).Offset, curbPoints(2).Elevation + dims.Back, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBack, ","))
                curbPoints(4) = Points.Add(curbPoints(3).Offset - dims.Top * topIn, curbPoints(3).Elevation - dims.TopDep, ElsaNo.FDOTSAUtilities.FormatCodes(codePointFace, ","))

                curbLinks(0) = Links.Add(curbPoints(0), curbPoints(1), "")
                ' The curb bottom carries the datum code only when there is no base; otherwise the
                ' datum moves to the bottom link of the base.
                If (baseDepth = 0.0) Then
                    curbLinks(1) = Links.Add(curbPoints(1), curbPoints(2), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkDatum, ","))
                Else
                    curbLinks(1) = Links.Add(curbPoints(1), curbPoints(2), "")
                End If
                curbLinks(2) = Links.Add(curbPoints(2), curbPoints(3), "")
                curbLinks(3) = Links.Add(curbPoints(3), curbPoints(4), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkTop, ","))
                ' This closing link back to the flowline completes the loop that the curb shape is
                ' built from.
                curbLinks(4) = Links.Add(curbPoints(4), curbPoints(0), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkTop, ","))

                If (baseDepth <> 0.0) Then
                    ' The base reuses the curb's bottom inside point, so base and curb share that
                    ' vertex. The extension is added past bottom outside. With the defaults above,
                    ' the base corners are (0,-1.083), (1.083,-1.083), (1.083,-1.75) and
                    ' (0,-1.75).
                    basePoints(0) = curbPoints(1)
                    basePoints(1) = Points.Add(curbPoints(2).Offset + baseExtension * topIn, curbPoints(2).Elevation, "")
                    basePoints(2) = Points.Add(basePoints(1).Offset, basePoints(1).Elevation - baseDepth, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomOutsideBase, ","))
                    basePoints(3) = Points.Add(basePoints(0).Offset, basePoints(0).Elevation - baseDepth, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomInsideBase, ","))

                    baseLinks(0) = Links.Add(basePoints(0), basePoints(1), "")
                    baseLinks(1) = Links.Add(basePoints(1), basePoints(2), "")
                    baseLinks(2) = Links.Add(basePoints(2), basePoints(3), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkDatum, ","))
                    baseLinks(3) = Links.Add(basePoints(3), basePoints(0), "")
                End If
            Case 1
                ' Insertion point 1 anchors the back of curb at (0,0), then walks down the back,
                ' across the bottom and up the front to the flowline. The face is placed from the
                ' back point by the top width and the top drop. With curbType 0 and topIn +1 this
                ' gives back (0,0), bottom outside (0,-1.5), bottom inside (0.75,-1.5), flowline
                ' (0.75,-0.417) and face (0.75,-0.25).
                curbPoints(0) = Points.Add(0, 0, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBack, ","))
                curbPoints(1) = Points.Add(curbPoints(0).Offset, curbPoints(0).Elevation - dims.Back, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomOutside, ","))
                curbPoints(2) = Points.Add(curbPoints(1).Offset + dims.Bottom * topIn, curbPoints(1).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomInside, ","))
                curbPoints(3) = Points.Add(curbPoints(2).Offset, curbPoints(2).Elevation + dims.Front, ElsaNo.FDOTSAUtilities.FormatCodes(codePointFlowLine, ","))
                curbPoints(4) = Points.Add(curbPoints(0).Offset + dims.Top * topIn, curbPoints(0).Elevation - dims.TopDep, ElsaNo.FDOTSAUtilities.FormatCodes(codePointFace, ","))

                curbLinks(0) = Links.Add(curbPoints(0), curbPoints(1), "")
                ' Same datum rule as in the flowline case, with the test written inverted.
                If (baseDepth <> 0.0) Then
                    curbLinks(1) = Links.Add(curbPoints(1), curbPoints(2), "")
                Else
                    curbLinks(1) = Links.Add(curbPoints(1), curbPoints(2), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkDatum, ","))
                End If
                curbLinks(2) = Links.Add(curbPoints(2), curbPoints(3), "")
                curbLinks(3) = Links.Add(curbPoints(3), curbPoints(4), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkTop, ","))
                curbLinks(4) = Links.Add(curbPoints(4), curbPoints(0), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkTop, ","))

                If (baseDepth <> 0.0) Then
                    ' Here basePoints(0) is the bottom outside point at the anchor's offset, and
                    ' the extension is added past bottom inside. With the defaults, the base
                    ' corners are (0,-1.5), (1.083,-1.5), (1.083,-2.167) and (0,-2.167).
                    basePoints(0) = curbPoints(1)
                    basePoints(1) = Points.Add(curbPoints(2).Offset + baseExtension * topIn, curbPoints(2).Elevation, "")
                    basePoints(2) = Points.Add(basePoints(1).Offset, basePoints(1).Elevation - baseDepth, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomOutsideBase, ","))
                    basePoints(3) = Points.Add(basePoints(0).Offset, basePoints(0).Elevation - baseDepth, ElsaNo.FDOTSAUtilities.FormatCodes(codePointBottomInsideBase, ","))

                    baseLinks(0) = Links.Add(basePoints(0), basePoints(1), "")
                    baseLinks(1) = Links.Add(basePoints(1), basePoints(2), "")
                    baseLinks(2) = Links.Add(basePoints(2), basePoints(3), ElsaNo.FDOTSAUtilities.FormatCodes(codeLinkDatum, ","))
                    baseLinks(3) = Links.Add(basePoints(3), basePoints(0), "")
                End If
        End Select

        Dim shape As Autodesk.Civil.DatabaseServices.Shape
        ' The curb shape is built from the five curb links. The base shape is added only under the
        ' same nonzero baseDepth test that created the base links.
        shape = Shapes.Add(curbLinks, ElsaNo.FDOTSAUtilities.FormatCodes(codeShapeCurb, ","))
        If (baseDepth <> 0.0) Then
            shape = Shapes.Add(baseLinks, ElsaNo.FDOTSAUtilities.FormatCodes(codeShapeBase, ","))
        End If

    End Sub

    ''' <summary>
    ''' Holds one curb type's dimensions as set in DrawImplement. Front and Back are the vertical
    ''' heights on the flowline and back sides, Bottom and Top are horizontal widths, and TopDep is
    ''' the drop from the back point to the face point.
    ''' </summary>
    Public Structure CurbDimensions
        Dim Front As Double
        Dim Bottom As Double
        Dim Back As Double
        Dim Top As Double
        Dim TopDep As Double
        Dim Face As Double
    End Structure

End Class
