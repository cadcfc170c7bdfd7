' Builds a corridor cross-section of a rectangular wall panel with an optional rectangular pile
' beneath it. GetInputParametersImplement registers long, double and string parameters with
' default values. DrawImplement reads the same parameters back by name and falls back to the class
' defaults when a read throws. It then turns the two index parameters into lengths in feet, checks
' the pile cover, and adds points, links and shapes to the corridor state. Both methods look
' parameters up by the same string names, so renaming one side alone makes DrawImplement silently
' use the defaults.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo


''' <summary>
''' Subassembly creates a precast noise wall with an optional pile
''' </summary>
Public Class DrabeRa
    Inherits SATemplate

    ''' <summary>
    ''' Point, link and shape codes for the wall all default to the shared Wall_System code, and
    ''' those for the pile default to the Footing code. Each can be overridden through the matching
    ''' string parameter.
    ''' </summary>
    Private WallPointCodeDefault As String = ElsaNo.CodesSpecific.Codes.Wall_System.Code
    Private WallLinkCodeDefault As String = ElsaNo.CodesSpecific.Codes.Wall_System.Code
    Private WallShapeCodeDefault As String = ElsaNo.CodesSpecific.Codes.Wall_System.Code
    Private PilePointCodeDefault As String = ElsaNo.CodesSpecific.Codes.Footing.Code
    Private PileLinkCodeDefault As String = ElsaNo.CodesSpecific.Codes.Footing.Code
    Private PileShapeCodeDefault As String = ElsaNo.CodesSpecific.Codes.Footing.Code

    ''' <summary>
    ''' The two index defaults are positions in the Select Case tables in DrawImplement, not
    ''' lengths. Index 0 gives a 12 ft wall and index 2 gives an 11 ft pile.
    ''' </summary>
    Private Const WallHeightIndexDefault As Long = 0 '12 ft.
    Private Const WallThicknessDefault As Double = 1 'ft.
    Private Const PileLengthIndexDefault As Long = 2 '11 ft.
    Private Const PileDiameterDefault As Double = 2 'ft
    ''' <summary>
    ''' Equals 6.5/12 ft. It sits just above the 0.54166 lower bound checked in DrawImplement, so
    ''' the default cover passes validation.
    ''' </summary>
    Private Const PileCoverDefault As Double = 0.5416666666666666 '6.5 inches (relative to the top of Datum elevation (ft)
    ''' <summary>
    ''' Zero means the pile is drawn. Only a value of exactly 1 suppresses it; any other value still
    ''' draws the pile.
    ''' </summary>
    Private Const ShowPileDefault As Long = 0


    ''' <summary>
    '''  Default Constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Adds the input parameters of the subassembly with their default values.
    ''' </summary>
    ''' <param name="corridorState">Contains all possible input parameters available to subassemblies.</param>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        'UI shows and updates:
        MyBase.GetInputParametersImplement(corridorState)

        'These need default values because the GUI needs to have value in order to properly draw.
        Dim paramD As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramLong As ParamLongCollection = corridorState.ParamsLong
        Dim paramString As ParamStringCollection = corridorState.ParamsString


        ' These names must match the strings read in DrawImplement, or the drawing falls back to
        ' the constants above.
        paramLong.Add("WallHeightIndex", WallHeightIndexDefault)
        paramLong.Add("PileLengthIndex", PileLengthIndexDefault)
        paramLong.Add("ShowPile", ShowPileDefault)
        paramD.Add("WallThickness", WallThicknessDefault)
        paramD.Add("PileDiameter", PileDiameterDefault)
        paramD.Add("PileCover", PileCoverDefault)

        ''Codes submitted to the Civil 3D Model.  These can be customized to your company's standards.
        paramString.Add("WallPointCode", WallPointCodeDefault)
        ' DrawImplement passes each code string through FormatCodes with a comma separator before
        ' using it.
        paramString.Add("WallLinkCode", WallLinkCodeDefault)
        paramString.Add("WallShapeCode", WallShapeCodeDefault)
        paramString.Add("PilePointCode", PilePointCodeDefault)
        paramString.Add("PileLinkCode", PileLinkCodeDefault)
        paramString.Add("PileShapeCode", PileShapeCodeDefault)

    End Sub

    ''' <summary>
    ''' Constructs the subassembly
    ''' </summary>
    ''' <param name="corridorState">Accessor to corridor object model</param>
    ''' <remarks></remarks>
    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        Dim paramL As ParamLongCollection = corridorState.ParamsLong
        Dim paramD As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramS As ParamStringCollection = corridorState.ParamsString
        Dim points As PointCollection = corridorState.Points
        Dim links As LinkCollection = corridorState.Links
        Dim shapes As ShapeCollection = corridorState.Shapes
        Dim WallHeightIndex As Long
        ' Starts at 12 because the Select Case below has no Case Else. An index outside 0 to 10
        ' leaves the wall 12 ft tall.
        Dim WallHeight As Double = 12
        Try
            ' Any exception while reading, such as a missing parameter, is caught, and the class
            ' default is used instead.
            WallHeightIndex = paramL.Value("WallHeightIndex")
        Catch ex As Exception
            WallHeightIndex = WallHeightIndexDefault
        End Try

        ' Each index maps to 12 plus the index in feet. For example, index 4 gives 16 ft and index
        ' 10 gives 22 ft.
        Select Case WallHeightIndex
            Case 0
                WallHeight = 12
            Case 1
                WallHeight = 13
            Case 2
                WallHeight = 14
            Case 3
                WallHeight = 15
            Case 4
                WallHeight = 16
            Case 5
                WallHeight = 17
            Case 6
                WallHeight = 18
            Case 7
                WallHeight = 19
            Case 8
                WallHeight = 20
            Case 9
                WallHeight = 21
            Case 10
                WallHeight = 22
        End Select
        Dim WallThickness As Double
        Try
            WallThickness = paramD.Value("WallThickness")
        Catch ex As Exception
            WallThickness = WallThicknessDefault
        End Try

        Dim PileLengthIndex As Long
        ' Starts at 11 for the same reason as WallHeight. An index outside 0 to 12 keeps an 11 ft
        ' pile.
        Dim PileLength As Double = 11
        Try
            PileLengthIndex = paramL.Value("PileLengthIndex")
        Catch ex As Exception
            PileLengthIndex = PileLengthIndexDefault
        End Try

        ' Each index maps to 9 plus the index in feet. For example, index 0 gives 9 ft and index
        ' 12 gives 21 ft.
        Select Case PileLengthIndex
            Case 0
                PileLength = 9
            Case 1
                PileLength = 10
            Case 2
                PileLength = 11
            Case 3
                PileLength = 12
            Case 4
                PileLength = 13
            Case 5
                PileLength = 14
            Case 6
                PileLength = 15
            Case 7
                PileLength = 16
            Case 8
                PileLength = 17
            Case 9
                PileLength = 18
            Case 10
                PileLength = 19
            Case 11
                PileLength = 20
            Case 12
                PileLength = 21
        End Select


        Dim PileDiameter As Double
        Try
            PileDiameter = paramD.Value("PileDiameter")
        Catch ex As Exception
            PileDiameter = PileDiameterDefault
        End Try

        Dim PileCover As Double
        Try
            PileCover = paramD.Value("PileCover")
        Catch ex As Exception
            PileCover = PileCoverDefault
        End Try

        'Verify user inputs
        If Math.Abs(PileCover) < 0.54166 Or Math.Abs(PileCover) > 1.54167 Then
            ' The absolute cover must lie between about 0.54166 and 1.54167 ft, which is 6.5 to
            ' 18.5 inches. Returning here leaves this section with no points, links or shapes,
            ' whether or not a pile was requested.
            ElsaNo.FDOTSAUtilities.RecordError(corridorState, CType(-2147221503, CorridorError), "Pile cover must be => 6.5 inches and <= 1 ft-6.5 inches ", corridorState.CurrentSubassemblyName)
            Return
        End If

        Dim ShowPile As Long
        Try
            ShowPile = paramL.Value("ShowPile")
        Catch ex As Exception
            ShowPile = ShowPileDefault
        End Try

        ' Pile visibility depends only on ShowPile. The wall is always drawn once validation
        ' passes.
        Dim DrawPile = True
        If ShowPile = 1 Then DrawPile = False


        Dim WallPointCode As String
        Try
            WallPointCode = paramS.Value("WallPointCode")
        Catch ex As Exception
            WallPointCode = WallPointCodeDefault
        End Try
        Dim WallLinkCode As String
        Try
            WallLinkCode = paramS.Value("WallLinkCode")
        Catch ex As Exception
            WallLinkCode = WallLinkCodeDefault
        End Try
        Dim WallShapeCode As String
        Try
            WallShapeCode = paramS.Value("WallShapeCode")
        Catch ex As Exception
            WallShapeCode = WallShapeCodeDefault
        End Try

        Dim PilePointCode As String
        Try
            PilePointCode = paramS.Value("PilePointCode")
        Catch ex As Exception
            PilePointCode = PilePointCodeDefault
        End Try
        Dim PileLinkCode As String
        Try
            PileLinkCode = paramS.Value("PileLinkCode")
        Catch ex As Exception
            PileLinkCode = PileLinkCodeDefault
        End Try
        Dim PileShapeCode As String
        Try
            PileShapeCode = paramS.Value("PileShapeCode")
        Catch ex As Exception
            PileShapeCode = PileShapeCodeDefault
        End Try

        ' The arrays hold five entries (indices 0 to 4). Point 0 is repeated as the closing end of
        ' the last link, so the wall outline is a closed loop.
        Dim WallPoints(4) As Point
        Dim WallLinks(4) As Link
        ' Cover is forced negative, so the wall base always sits below the origin. With the
        ' defaults (cover 0.5417, thickness 1, height 12), the points are (0, -0.5417), (-0.5,
        ' -0.5417), (-0.5, 11.4583), (0.5, 11.4583) and (0.5, -0.5417). The wall is therefore
        ' centred on offset zero.
        WallPoints(0) = points.Add(0, Math.Abs(PileCover) * -1, ElsaNo.FDOTSAUtilities.FormatCodes(WallPointCode, ","))
        WallPoints(1) = points.Add(WallPoints(0).Offset - (WallThickness / 2), WallPoints(0).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(WallPointCode, ","))
        WallPoints(2) = points.Add(WallPoints(1).Offset, WallPoints(1).Elevation + WallHeight, ElsaNo.FDOTSAUtilities.FormatCodes(WallPointCode, ","))
        WallPoints(3) = points.Add(WallPoints(2).Offset + WallThickness, WallPoints(2).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(WallPointCode, ","))
        WallPoints(4) = points.Add(WallPoints(3).Offset, WallPoints(0).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(WallPointCode, ","))


        ' Without a pile, the two base links (point 0 to 1 and point 4 to 0) also carry the Datum
        ' code. With a pile, the Datum code moves to the pile tip link instead.
        If DrawPile = True Then
            WallLinks(0) = links.Add(WallPoints(0), WallPoints(1), ElsaNo.FDOTSAUtilities.FormatCodes(WallLinkCode, ","))
        Else
            WallLinks(0) = links.Add(WallPoints(0), WallPoints(1), ElsaNo.FDOTSAUtilities.FormatCodes(WallLinkCode & "," & ElsaNo.CodesSpecific.Codes.Datum.Code, ","))
        End If
        WallLinks(1) = links.Add(WallPoints(1), WallPoints(2), ElsaNo.FDOTSAUtilities.FormatCodes(WallLinkCode, ","))
        WallLinks(2) = links.Add(WallPoints(2), WallPoints(3), ElsaNo.FDOTSAUtilities.FormatCodes(WallLinkCode, ","))
        WallLinks(3) = links.Add(WallPoints(3), WallPoints(4), ElsaNo.FDOTSAUtilities.FormatCodes(WallLinkCode, ","))
        If DrawPile = True Then
            WallLinks(4) = links.Add(WallPoints(4), WallPoints(0), ElsaNo.FDOTSAUtilities.FormatCodes(WallLinkCode, ","))
        Else
            WallLinks(4) = links.Add(WallPoints(4), WallPoints(0), ElsaNo.FDOTSAUtilities.FormatCodes(WallLinkCode & "," & ElsaNo.CodesSpecific.Codes.Datum.Code, ","))
        End If


        Dim WallShape As Shape
        ' The shape is built from all five wall links in order, running around the outline from
        ' point 0 back to point 0.
        WallShape = shapes.Add(WallLinks, ElsaNo.FDOTSAUtilities.FormatCodes(WallShapeCode, ","))

        ' The pile arrays are declared inside this block. Nothing about the pile exists outside
        ' it.
        If DrawPile = True Then
            Dim PilePoints(4) As Point
            Dim PileLinks(4) As Link

            ' The pile starts at the wall base point, so both shapes share offset zero and the
            ' base elevation. With diameter 2 and length 11, the points are (0, -0.5417), (-1,
            ' -0.5417), (-1, -11.5417), (1, -11.5417) and (1, -0.5417).
            PilePoints(0) = points.Add(WallPoints(0).Offset, WallPoints(0).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PilePointCode, ","))
            PilePoints(1) = points.Add(PilePoints(0).Offset - (PileDiameter / 2), PilePoints(0).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PilePointCode, ","))
            PilePoints(2) = points.Add(PilePoints(1).Offset, PilePoints(1).Elevation - PileLength, ElsaNo.FDOTSAUtilities.FormatCodes(PilePointCode, ","))
            PilePoints(3) = points.Add(PilePoints(2).Offset + PileDiameter, PilePoints(2).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PilePointCode, ","))
            PilePoints(4) = points.Add(PilePoints(3).Offset, PilePoints(0).Elevation, ElsaNo.FDOTSAUtilities.FormatCodes(PilePointCode, ","))

            PileLinks(0) = links.Add(PilePoints(0), PilePoints(1), ElsaNo.FDOTSAUtilities.FormatCodes(PileLinkCode, ","))
            PileLinks(1) = links.Add(PilePoints(1), PilePoints(2), ElsaNo.FDOTSAUtilities.FormatCodes(PileLinkCode, ","))
            ' Only the bottom link of the pile gets the Datum code. This marks the pile tip as the
            ' lowest surface of the section.
            PileLinks(2) = links.Add(PilePoints(2), PilePoints(3), ElsaNo.FDOTSAUtilities.FormatCodes(PileLinkCode & "," & ElsaNo.CodesSpecific.Codes.Datum.Code, ","))
            PileLinks(3) = links.Add(PilePoints(3), PilePoints(4), ElsaNo.FDOTSAUtilities.FormatCodes(PileLinkCode, ","))
            PileLinks(4) = links.Add(PilePoints(4), PilePoints(0), ElsaNo.FDOTSAUtilities.FormatCodes(PileLinkCode, ","))

            Dim PileShape As Shape
            ' The pile shape is added after the wall shape. The two shapes overlap only along the
            ' wall base line between offsets -0.5 and 0.5 under the defaults.
            PileShape = shapes.Add(PileLinks, ElsaNo.FDOTSAUtilities.FormatCodes(PileShapeCode, ","))
        End If
    End Sub

End Class
