' Adds a corridor subassembly that reports existing-pavement cross slopes at each station. At each
' station it scans the drawing for edge-of-pavement and lane-line entities between a left and
' right search offset. It samples the target surface at each found point and appends one row of
' slopes to the shared global string collection. At the end station of the region it writes all
' rows to a file and opens it. GetLogicalNamesImplement and GetInputParametersImplement register
' parameters, and DrawImplement then runs per station. The field oParamsStringGlobal is shared
' state: DrawImplement assigns it before CalculateLaneSlopeReport appends rows and
' OutputSlopeReport writes them.
#Region "Imports"

Imports System.IO
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports Autodesk.AutoCAD.DatabaseServices

Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.EditorInput

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD
Imports ElsaNo

#End Region

''' <summary>
''' SATemplate calls the overridden Implement methods below. Only DrawImplement produces geometry
''' and report rows.
''' </summary>
Public Class CydaTro
    Inherits SATemplate

#Region "Private Const"

    ''' <summary>
    ''' Default for the OuterStructureLayer parameter: a comma-separated list that DrawImplement
    ''' splits into an array of layer names for Scan.
    ''' </summary>
    Private Const ExistPavementLayerDefault As String = "PavtAsphalt_ep, PavtConcrete_ep"
    Private Const LaneLineLayerDefault As String = "LaneLine_ep"
    Private Const SearchLimitLayerDefault As String = "SearchLimit"

    ''' <summary>
    ''' Entity type names that Scan receives as its filter. They are split on commas like the layer
    ''' lists.
    ''' </summary>
    Private Const SearchEntitiesDefault As String = "LINE,LWPOLYLINE,POLYLINE,ARC,AEC_SVFIGURE"
    ''' <summary>
    ''' Not a Const because its value is read from another class's member when the instance is
    ''' constructed.
    ''' </summary>
    Private LinkCodeDefault As String = CodesSpecific.Codes.Top.Code
    Private Const GeometryLogFilenameDefault As String = ".\@corr\@sa_SlopeReport.csv"

    ''' <summary>
    ''' Long flags in which 0 means off and any other value means on, as DrawImplement tests them.
    ''' </summary>
    Private Const UseSearchLimitsDefault As Integer = 0
    Private Const TargetXrefsDefault As Integer = 1
    Private Const DrawLinksDefault As Integer = 1
    ''' <summary>
    ''' Number of decimal places passed to Math.Round and FormatDecimalString for each reported
    ''' slope.
    ''' </summary>
    Private Const RoundingDecimalPointsDefault As Integer = 1

    ''' <summary>
    ''' Search distances on each side of the alignment. DrawImplement can shrink them to the nearest
    ''' search-limit hit.
    ''' </summary>
    Private Const RightSearchDefault As Double = 100.0#
    Private Const LeftSearchDefault As Double = 100.0#
    ''' <summary>
    ''' Largest world X difference at which a pavement edge is treated as the same place as the
    ''' adjacent lane line and left out of the segment list.
    ''' </summary>
    Private Const PavementToLaneLineToleranceDefault As Double = 1.0#

#End Region

    ''' <summary>
    ''' Set from corridorState.ParamsStringGlobal on every DrawImplement call.
    ''' CalculateLaneSlopeReport adds one row per station to it, and OutputSlopeReport writes every
    ''' row.
    ''' </summary>
    Public oParamsStringGlobal As ParamStringCollection

#Region "Overrides"

    ''' <summary>
    ''' Registers two long-valued logical names, TargetSurface and WidthTarget, whose values are
    ''' OffsetTargetType members cast to Long.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)

        With corridorState.ParamsLong
            Dim vParamLong As ParamLong
            vParamLong = .Add("TargetSurface", CType(OffsetTargetType.Surface, Long))
            vParamLong.DisplayName = "Surface Target"
            vParamLong = .Add("WidthTarget", CType(OffsetTargetType.Width, Long))
            vParamLong.DisplayName = "Width Target"
        End With
    End Sub

    ''' <summary>
    ''' The names registered here must match those DrawImplement reads; a name that does not match
    ''' makes the read throw, and the default is used. This GeometryLogFilename default has no ".\"
    ''' prefix, so OutputSlopeReport leaves it relative and FileInfo resolves it against the
    ''' process's current directory.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        With corridorState
            With .ParamsDouble
                .Add("LeftSearch", LeftSearchDefault)
                .Add("RightSearch", RightSearchDefault)
                .Add("PavementToLaneLineTolerance", PavementToLaneLineToleranceDefault)
            End With

            With .ParamsLong
                .Add("UseSearchLimits", UseSearchLimitsDefault)
                .Add("TargetXRefEntities", TargetXrefsDefault)
                .Add("DrawLinks", DrawLinksDefault)
                .Add("RoundingDecimalPoints", RoundingDecimalPointsDefault)
            End With

            With .ParamsString
                .Add("SearchEntities", SearchEntitiesDefault)
                .Add("SearchLimitLayer", SearchLimitLayerDefault)
                .Add("OuterStructureLayer", ExistPavementLayerDefault)
                .Add("LaneLineLayer", LaneLineLayerDefault)
                .Add("LinkCode", LinkCodeDefault)
                .Add("GeometryLogFilename", "@corr\@sa_GeometryLog.csv")
            End With

        End With

    End Sub

    ''' <summary>
    ''' Runs once per station. It reads every parameter with a fallback and returns early in layout
    ''' mode or without a surface. It optionally narrows the search offsets, scans pavement edges
    ''' and lane lines, computes the slope row, and on the region's last station writes the report.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        Dim oDatabase As Database = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
        Dim oTransMan As TransactionManager = oDatabase.TransactionManager

        With corridorState
            Dim oParamsSurface As ParamSurfaceCollection = .ParamsSurface
            Dim oParamsOffsetTarget As ParamOffsetTargetCollection = .ParamsOffsetTarget
            Dim oParamsDouble As ParamDoubleCollection = .ParamsDouble
            Dim oParamsString As ParamStringCollection = .ParamsString
            Dim oParamsLong As ParamLongCollection = .ParamsLong
            Dim oPoints As PointCollection = .Points
            Dim oLinks As LinkCollection = .Links
            ' This assignment must come before CalculateLaneSlopeReport and OutputSlopeReport,
            ' which both read the field.
            oParamsStringGlobal = .ParamsStringGlobal

            '########  Get parameters from Corridor State

            Dim pavementToLaneLineTolerance As Double
            ' Each read sits in its own Try, because a parameter that is missing from the
            ' collection throws; the Catch supplies a fallback value.
            Try
                pavementToLaneLineTolerance = oParamsDouble.Value("PavementToLaneLineTolerance")
            Catch
                pavementToLaneLineTolerance = 100.0#
            End Try


            Dim vLeftSearch As Double
            Dim vRightSearch As Double
            Try
                vRightSearch = oParamsDouble.Value("RightSearch")
            Catch
                vRightSearch = 100.0#
            End Try
            Try
                vLeftSearch = oParamsDouble.Value("LeftSearch")
            Catch
                vLeftSearch = 100.0#
            End Try

            'Get string parameters
            Dim vGeometryLogFilename As String
            Try
                vGeometryLogFilename = oParamsString.Value("GeometryLogFilename")
            Catch ex As Exception
                vGeometryLogFilename = GeometryLogFilenameDefault
            End Try

            'Get long parameters 
            Dim vDrawLinks As Integer
            Dim vRoundingDecimalPoints As Integer

            Dim vTargetXrefs As Integer
            Try
                vDrawLinks = oParamsLong.Value("DrawLinks")
            Catch ex As Exception
                vDrawLinks = DrawLinksDefault
            End Try
            Try
                vRoundingDecimalPoints = oParamsLong.Value("RoundingDecimalPoints")
            Catch ex As Exception
                vRoundingDecimalPoints = RoundingDecimalPointsDefault
            End Try
            Try
                vTargetXrefs = oParamsLong.Value("TargetXRefEntities")
            Catch ex As Exception
                vTargetXrefs = TargetXrefsDefault
            End Try


            ' --------------------------------------------------------------------
            'Get specific values from parameters

            Dim vLinkCode As String
            Try
                vLinkCode = oParamsString.Value("LinkCode")
            Catch ex As Exception
                vLinkCode = LinkCodeDefault
            End Try

            ' Comma-separated layer names for the optional search-limit scan.
            Dim vSearchLimitLayers As String
            Try
                vSearchLimitLayers = oParamsString.Value("SearchLimitLayer")
            Catch ex As Exception
                vSearchLimitLayers = ExistPavementLayerDefault
            End Try
            Dim aSearchLimitLayers() As String = New String() {}
            ' An empty value leaves the array empty, which later skips the narrowing step. A
            ' single name without commas gives a one-element array.
            If vSearchLimitLayers.Length > 0 Then
                If vSearchLimitLayers = "" Then
                Else
                    aSearchLimitLayers = vSearchLimitLayers.Split(",")
                    For Each s As String In aSearchLimitLayers
                        s.Trim(" ")
                    Next
                End If
            End If

            Dim vUseSearchLimits As Long
            Dim vUseSearchLimitsBln As Boolean
            Try
                vUseSearchLimits = oParamsLong.Value("UseSearchLimits")
            Catch ex As Exception
                vUseSearchLimits = 0
            End Try
            ' Turns the Long parameter into a Boolean; for example, 2 counts as True just like 1.
            If vUseSearchLimits = 0 Then
                vUseSearchLimitsBln = False
            Else : vUseSearchLimitsBln = True
            End If


            Dim vExistPavementLayer As String
            Try
                vExistPavementLayer = oParamsString.Value("OuterStructureLayer")
            Catch ex As Exception
                vExistPavementLayer = ExistPavementLayerDefault
            End Try
            Dim aExistPavementLayer As String() = New String() {}
            ' The word "none", in any letter case, or an empty value gives an empty layer array
            ' for the edge scan.
            If vExistPavementLayer.Length > 0 AndAlso vExistPavementLayer.ToLower <> "none" Then
                aExistPavementLayer = vExistPavementLayer.Split(",")
            End If


            Dim vLaneLineLayer As String
            Try
                vLaneLineLayer = oParamsString.Value("LaneLineLayer")
            Catch ex As Exception
                vLaneLineLayer = LaneLineLayerDefault
            End Try
            Dim aLaneLineLayer As String() = New String() {}
            ' The same "none" and empty rules apply to the lane-line layers.
            If vLaneLineLayer.Length > 0 AndAlso vLaneLineLayer.ToLower <> "none" Then
                aLaneLineLayer = vLaneLineLayer.Split(",")
            End If


            Dim vSearchEntities As String
            Try
                vSearchEntities = oParamsString.Value("SearchEntities")
            Catch ex As Exception
                vSearchEntities = SearchEntitiesDefault
            End Try
            Dim aSearchEntities As String() = New String() {}
            ' The same rules apply to the entity type filter.
            If vSearchEntities.Length > 0 AndAlso vSearchEntities.ToLower <> "none" Then
                aSearchEntities = vSearchEntities.Split(",")
            End If




            '############ Specific Statements begin here  ############

            If corridorState.Mode = Autodesk.Civil.Runtime.CorridorMode.LogicalNamesAndParameters Then
                ' In parameter and layout mode there is no surface or station to scan, so a flat
                ' 10-unit link from offset 5 to -5 at elevation 0 is drawn as a placeholder, and
                ' the method returns.
                oPoints.Add(5, 0, "")
                oPoints.Add(-5, 0, "")
                oLinks.Add(oPoints(0), oPoints(1), "")
                Return
            End If

            Dim oTargetSurfaceId As ObjectId
            Try
                ' Without a surface no elevation can be sampled, so an error is recorded and no
                ' points, links or report row are made for this station.
                oTargetSurfaceId = oParamsSurface.Value("TargetSurface")
            Catch
                RecordError(corridorState, CorridorError.SurfaceTargetIsMissing, "TargetSurface", "CydaTro")
                Return
            End Try

            '' Set Origin variables
            Dim origin As New PointInMem()
            Dim oAlignmentId As ObjectId
            ' Fills the alignment id and origin ByRef. origin.Elevation is later subtracted from
            ' sampled elevations so that drawn points sit relative to the attachment point.
            Call GetAlignmentAndOrigin(corridorState, oAlignmentId, origin)

            Dim align As Alignment = oTransMan.GetObject(oAlignmentId, OpenMode.ForRead, False, True)

            'Get outer structure edge points from search limit
            Dim oSearchLimitIds(-1) As String
            Dim oFoundIds As ObjectIdCollection
            Dim oFoundPts As Point3dCollection

            '' Narrow the left and right search offsets to the search limit lines
            If vUseSearchLimitsBln = True Then

                ' Narrowing runs only when the first search-limit layer name is non-empty.
                If aSearchLimitLayers.Length > 0 AndAlso aSearchLimitLayers(0) <> "" Then
                    oFoundIds = New ObjectIdCollection
                    oFoundPts = New Point3dCollection

                    'Set left offset to look for pavement points
                    Scan(align, corridorState.CurrentStation, vLeftSearch, 0.0,
                              aSearchLimitLayers, aSearchEntities, oSearchLimitIds, oFoundPts, oFoundIds, vTargetXrefs <> 0, "")
                    ' The left scan covers vLeftSearch to 0. For "left", findClosestPoint keeps
                    ' the most negative non-positive offset, so hits at -3 and -8 return -8 and
                    ' vLeftSearch becomes 8.
                    Dim tmpDistance As Double
                    If Not IsNothing(oFoundPts) Then
                        If oFoundPts.Count > 0 Then
                            If findClosestPoint(corridorState, oAlignmentId, oFoundPts, vLeftSearch, tmpDistance, "left", True) Then
                                vLeftSearch = Math.Abs(tmpDistance)
                            End If
                        End If
                    End If

                    'Set right offset to look for pavement points
                    Scan(align, corridorState.CurrentStation, 0.0, vRightSearch,
                              aSearchLimitLayers, aSearchEntities, oSearchLimitIds, oFoundPts, oFoundIds, vTargetXrefs <> 0, "")
                    ' The right scan covers 0 to vRightSearch. For "right", findClosestPoint keeps
                    ' the smallest non-negative offset, so hits at 4 and 9 make vRightSearch 4.
                    If Not IsNothing(oFoundPts) Then
                        If oFoundPts.Count > 0 Then
                            If findClosestPoint(corridorState, oAlignmentId, oFoundPts, vRightSearch, tmpDistance, "right", True) Then
                                vRightSearch = tmpDistance
                            End If
                        End If
                    End If
                End If

            End If

            ' New collections keep the search-limit hits out of the edge scan results.
            oFoundIds = New ObjectIdCollection
            oFoundPts = New Point3dCollection
            'Get outer structure edge point from left to right offset
            Scan(align, corridorState.CurrentStation, vLeftSearch, vRightSearch,
                              aExistPavementLayer, aSearchEntities, oSearchLimitIds, oFoundPts, oFoundIds, vTargetXrefs <> 0, "")
            ' CalculateLaneSlopeReport counts with the ids but indexes the points by the same
            ' index, so these two collections are expected to line up one to one and in matching
            ' order.
            Dim ExistingPavePoints As Point3dCollection = oFoundPts
            Dim ExistingPaveIds As ObjectIdCollection = oFoundIds

            'Get lane line points from left to right offset
            Dim oFoundIds2 As New ObjectIdCollection
            Dim oFoundPts2 As New Point3dCollection
            Scan(align, corridorState.CurrentStation, vLeftSearch, vRightSearch,
                              aLaneLineLayer, aSearchEntities, oSearchLimitIds, oFoundPts2, oFoundIds2, vTargetXrefs <> 0, "")
            Dim LaneLinePoints As Point3dCollection = oFoundPts2
            Dim LaneLineIds As ObjectIdCollection = oFoundIds2

            'Calculate Slope Report
            If Not IsNothing(ExistingPaveIds) Then
                ' Edges must come in pairs, each pair bounding one pavement area. A count of 3, or
                ' of 0, records a warning, and no row is added for this station.
                If ExistingPaveIds.Count Mod 2 <> 0 Or ExistingPaveIds.Count <= 0 Then
                    Dim errorMsg As String = "Odd number of lane edges detected (" & ExistingPaveIds.Count.ToString & "), "
                    corridorState.RecordError(CorridorError.ScanCorrupt, CorridorErrorLevel.Warning, errorMsg, "Existing Lane Slope", True)
                Else
                    CalculateLaneSlopeReport(corridorState, oAlignmentId, oTargetSurfaceId, ExistingPaveIds, ExistingPavePoints, _
                                         LaneLineIds, LaneLinePoints, vDrawLinks, pavementToLaneLineTolerance, origin.Elevation, vLinkCode, vRoundingDecimalPoints)
                End If
            End If


            'Write report out to text file
            If Math.Abs(corridorState.CurrentStation - corridorState.CurrentRegionEndStation) < 0.0000000001 Then
                ' The file is written only when the station equals the region end station within
                ' 1e-10, so it holds every row added over the region.
                OutputSlopeReport(corridorState, align, vGeometryLogFilename)
            End If

        End With

    End Sub

#End Region

#Region "PELTELIN Methods"

    ''' <summary>
    ''' Builds one row: the station, then one rounded slope per segment, with segments taken pair by
    ''' pair across the pavement. Each pair's segment points are the kept pavement edges plus the
    ''' lane lines inside them. Each point is turned to station and offset, sampled on the surface,
    ''' and optionally drawn as points joined by a link with LinkCode.
    ''' </summary>
    Private Sub CalculateLaneSlopeReport(ByVal corridorState As CorridorState, _
                                         ByVal oAlignmentId As ObjectId, _
                                         ByVal oTargetSurfaceId As ObjectId, _
                                         ByVal ExistingPaveObjs As ObjectIdCollection, _
                                         ByVal ExistingPavePts As Point3dCollection, _
                                         ByVal LaneLineObjs As ObjectIdCollection, _
                                         ByVal LaneLinePts As Point3dCollection, _
                                         ByVal vDrawLinks As Integer, _
                                         ByVal pavementToLaneLineTolerance As Double, _
                                         ByVal originElevation As Double, _
                                         ByVal LinkCode As String, _
                                         ByVal vRoundingDecimalPoints As Long)
        'This function calculates the slope between lane lines and edge of pavement
        'We assume paired edges of pavement and lane lines in pt collections. 

        Dim sltString As String = ""

        Dim tmpDec = corridorState.CurrentStation
        ' The row starts with the station formatted to two decimals, followed by a comma, and
        ' slopes are appended after it.
        sltString = FDOTSAUtilities.ConvertStationValueToString(tmpDec, 2) & ","
        Dim oTransMan As TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager
        Dim align As Alignment

        ' The alignment is opened for read in a short transaction, and the later StationOffset
        ' calls use this object.
        Using oTrans As Transaction = oTransMan.StartTransaction
            align = oTrans.GetObject(oAlignmentId, OpenMode.ForRead, False, True)
        End Using

        Dim oSearchLimitIds As New ObjectIdCollection

        With corridorState
            Dim oPoints As PointCollection = .Points
            Dim oLinks As LinkCollection = .Links

            Try
                'step through pavement edges in pairs
                Dim i As Integer
                ' Pairs are (0,1), (2,3) and so on; each pair is taken as the two edges of one
                ' pavement area.
                For i = 0 To ExistingPaveObjs.Count - 1 Step 2

                    'create pt collection, add both pavement points
                    Dim ExpandedPoints As New Point3dCollection
                    Dim ExpandedExistingPavePts As New Point3dCollection

                    'add existing pavement points
                    Try
                        ExpandedExistingPavePts.Add(ExistingPavePts(i))
                        ExpandedExistingPavePts.Add(ExistingPavePts(i + 1))
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                    'list lane line points within the distance of pavement
                    Try
                        For Each pt In LaneLinePts
                            ' A tolerance of 0 is passed, so any lane-line point strictly between
                            ' the pair's offsets counts. The lane lines keep the order Scan
                            ' returned them in; no sort is applied here.
                            If pointInsidePavementStructure(corridorState, align, pt, ExpandedExistingPavePts, 0.0) Then
                                ExpandedPoints.Add(pt)
                            End If
                        Next
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                    'Add pavement edge points, use both pavement points if no lane line was found. Otherwise add a pavement point only if it is outside of tolerance
                    Dim sortedPoints As New Point3dCollection
                    Try
                        ' With no lane line inside the pair, the row gets one slope across the
                        ' whole pavement.
                        If ExpandedPoints.Count <= 0 Then
                            sortedPoints.Add(ExpandedExistingPavePts(0))
                            sortedPoints.Add(ExpandedExistingPavePts(1))
                        Else
                            ' The comparison uses world X, not offset. With a tolerance of 1, an
                            ' edge at X 100.0 and a first lane line at X 100.6 differ by 0.6, so
                            ' the edge is dropped and the first segment starts at the lane line.
                            If Math.Abs(ExpandedExistingPavePts(0).X - ExpandedPoints(0).X) > pavementToLaneLineTolerance Then
                                sortedPoints.Add(ExpandedExistingPavePts(0))
                            End If

                            'add lane line points
                            For Each pt As Point3d In ExpandedPoints
                                sortedPoints.Add(pt)
                            Next

                            ' The same test is made for the far edge against the last lane line.
                            If Math.Abs(ExpandedExistingPavePts(1).X - ExpandedPoints(ExpandedPoints.Count - 1).X) > pavementToLaneLineTolerance Then
                                sortedPoints.Add(ExpandedExistingPavePts(1))
                            End If

                        End If

                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                    Dim tmpOffset As Double
                    Dim tmpElev As Double

                    Dim x1 As Double, x2 As Double, y1 As Double, y2 As Double

                    Dim pt1 As Point
                    Dim pt2 As Point
                    Dim lnk As Link
                    Dim slope As Double
                    Try
                        ' N points give N-1 segments, and so N-1 slopes appended to the row.
                        For a As Integer = 0 To sortedPoints.Count - 2

                            ' tmpDec is overwritten with this point's own station, so the surface
                            ' is sampled where the point lies rather than at the corridor station.
                            align.StationOffset(sortedPoints(a).X, sortedPoints(a).Y, tmpDec, tmpOffset)

                            Call FDOTSAUtilities.CalcElevationOnSurface(oTargetSurfaceId, oAlignmentId, tmpDec, tmpOffset, tmpElev)
                            tmpElev = tmpElev - originElevation
                            x1 = tmpOffset
                            y1 = tmpElev

                            ' The Integer is used as a Boolean, so any non-zero value draws points
                            ' and links. pt1 is only assigned when drawing is on, which matches
                            ' its use at the link below.
                            If vDrawLinks Then
                                pt1 = oPoints.Add(tmpOffset, tmpElev, "")
                            End If

                            align.StationOffset(sortedPoints(a + 1).X, sortedPoints(a + 1).Y, tmpDec, tmpOffset)

                            Call FDOTSAUtilities.CalcElevationOnSurface(oTargetSurfaceId, oAlignmentId, tmpDec, tmpOffset, tmpElev)
                            tmpElev = tmpElev - originElevation
                            x2 = tmpOffset
                            y2 = tmpElev
                            If vDrawLinks Then
                                pt2 = oPoints.Add(tmpOffset, tmpElev, "")
                                lnk = oLinks.Add(pt1, pt2, LinkCode)
                            End If


                            ' This is rise over run in offset and elevation. For example, x1=-12,
                            ' y1=-0.24, x2=0, y2=0 gives 0.02, and the left-side flip makes it
                            ' -0.02. A right-side run from 0,0 to 12,-0.24 also gives -0.02. Equal
                            ' offsets make the Double division return infinity or NaN rather than
                            ' throw.
                            slope = (y2 - y1) / (x2 - x1)
                            If x1 < 0.0 AndAlso x2 <= 0.0 Then
                                slope *= -1
                            End If
                            ' For example, with 2 places, 0.0208 rounds to 0.02, and its string
                            ' "0.02" is passed to FormatDecimalString.
                            slope = Math.Round(slope, CInt(vRoundingDecimalPoints))
                            sltString &= FormatDecimalString(slope.ToString, vRoundingDecimalPoints) & ","

                        Next
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                Next  'next set of the pavement points

                ' The whole row is stored under the current station as its name, so one row exists
                ' per processed station.
                oParamsStringGlobal.Add(corridorState.CurrentStation, sltString)

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Splits the number's string at "." and rejoins the whole and fractional parts unchanged, so
    ''' "0.02" stays "0.02". A string with no "." returns "0." followed by numberDecimalPlaces
    ''' zeros, so "0" with 2 places gives "0.00".
    ''' </summary>
    Private Function FormatDecimalString(inputString As String, numberDecimalPlaces As Integer) As String
        Dim wholeNumberString As String
        Dim decimalString As String

        If Not inputString.Contains(".") Then
            wholeNumberString = "0"
            decimalString = String.Empty.PadRight(numberDecimalPlaces, "0")
            Return wholeNumberString + "." + decimalString
        End If

        Dim stringArray As String() = inputString.Split(".")

        wholeNumberString = stringArray(0)
        decimalString = stringArray(1)

        Return wholeNumberString + "." + decimalString

    End Function

    ''' <summary>
    ''' Expands the filename tokens, makes the target folder if needed, and writes a three-line
    ''' header, a blank line and every stored row. It then opens the file in the program associated
    ''' with its extension.
    ''' </summary>
    Private Sub OutputSlopeReport(ByVal corrState As CorridorState, ByVal align As Alignment, ByVal fileName As String)
        'change starting suffix to ending suffix in output filename
        Dim docname As String = DocumentManager.MdiActiveDocument.Name
        Dim dwgInfor As New IO.FileInfo(docname)
        ' The folder of the active drawing replaces ".\" in the filename.
        Dim folderName As String = dwgInfor.DirectoryName

        Dim suffix As String = "-"
        ' Region start and end stations, rounded to two decimals, form the "-start-end" suffix.
        Dim startNumString As String = (Math.Round(corrState.CurrentRegionStartStation, 2)).ToString
        Dim dash As String = "-"
        Dim endNumString As String = (Math.Round(corrState.CurrentRegionEndStation, 2)).ToString

        Dim startSuffix As String = suffix + startNumString + dash + endNumString
        Dim endSuffix As String = folderName & "\"

        ' Only names containing ".csv" get the station-range suffix.
        fileName = fileName.Replace(".csv", startSuffix & ".csv")


        'handle relative path where ".\dirname" gets replaced with folder name
        If fileName.Contains(".\") Then
            fileName = fileName.Replace(".\", endSuffix)
        End If

        'make folder name @corr
        If fileName.ToLower.Contains("@corr") Then
            ' The check ignores case, but Replace matches "@corr" exactly as written.
            fileName = fileName.Replace("@corr", corrState.CurrentCorridorName)
        End If

        'make folder name @SubAssemblyName
        If fileName.ToLower.Contains("@sa_") Then
            ' Only "@sa" is replaced and the underscore stays, so "@sa_SlopeReport" becomes
            ' "CydaTro_SlopeReport".
            fileName = fileName.Replace("@sa", Me.GetType().Name)
        End If
 
        Dim fi As FileInfo
        Try
            ' The FileInfo constructor throws on a malformed path. The failure is recorded as an
            ' IO error, and nothing is written.
            fi = New FileInfo(fileName)

        Catch ex As Exception
            RecordError(corrState, CorridorError.IOError, " Geometry log filename not legal : " & fileName & " : " & ex.Message, "CydaTro")
            Return
        End Try

        Dim di As DirectoryInfo = fi.Directory

        'Create directory for geometry log file if it doesn't exist
        If di IsNot Nothing AndAlso Not di.Exists Then
            Try
                Directory.CreateDirectory(di.FullName)
            Catch ex As Exception
                RecordError(corrState, CorridorError.IOError, " Unable to create Geometry output folder " & di.FullName & ": " & ex.Message, "PELTELINMillingPaving")
                Return
            End Try
        End If

        Dim tr As Transaction = DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction
        Dim dataAssm As Autodesk.Civil.DatabaseServices.Assembly
        Dim corridorName As String
        ' The Using block disposes the transaction after the assembly name is read.
        Using (tr)
            dataAssm = tr.GetObject(corrState.CurrentAssemblyId, OpenMode.ForRead)
            corridorName = dataAssm.Name
        End Using

        ' StreamWriter replaces any existing file of that name.
        Dim oWriter As New System.IO.StreamWriter(fileName)

        oWriter.WriteLine("Corridor Name: " & corrState.CurrentCorridorName)
        oWriter.WriteLine("Baseline Alignment: " & align.Name)
        oWriter.WriteLine("Station Range: " & FDOTSAUtilities.ConvertStationValueToString(corrState.CurrentRegionStartStation, 2) & " to " & FDOTSAUtilities.ConvertStationValueToString(corrState.CurrentRegionEndStation, 2))

        oWriter.WriteLine(" ")

        ' Rows are written in collection order, one line per processed station.
        For i As Integer = 0 To oParamsStringGlobal.Count - 1
            oWriter.WriteLine(oParamsStringGlobal(i).Value)
        Next

        oWriter.Close()

        'Open geometry log file
        Dim startInfo As New ProcessStartInfo
        With startInfo
            .FileName = fileName
            .UseShellExecute = True
        End With
        ' UseShellExecute opens the file with the program Windows associates with its extension.
        Process.Start(startInfo)
    End Sub


    ''' <summary>
    ''' Converts the test point and each pair of points to alignment offsets. It returns True when
    ''' the test point lies strictly between a pair's first and second offsets and farther than the
    ''' tolerance from both. With a pair at -12 and 0 and a tolerance of 0, a point at -6 returns
    ''' True and a point at -12 returns False. The pair must be ordered with the smaller offset
    ''' first, and the collection must have an even count.
    ''' </summary>
    Public Function pointInsidePavementStructure(ByVal corridorstate As CorridorState, ByRef align As Alignment, ByVal currPt As Point3d, ByVal Pts As Point3dCollection, ByVal pavementToLaneLineTolerance As Double) As Boolean
    'Use the left tolerance and right tolerance to get the information if the currPt is inside the pavement structure 
        Dim oTransMan As TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager
        Dim tmpAlgnOffset As Double, tmpAlgnOffset1 As Double, tmpAlgnOffset2 As Double
        Using oTrans As Transaction = oTransMan.StartTransaction

            '' Get the alignment offset of the current point
            align.StationOffset(currPt.X, currPt.Y, 0.0, corridorstate.CurrentStation, tmpAlgnOffset)

            For i As Integer = 0 To Pts.Count - 1 Step 2
                align.StationOffset(Pts(i).X, Pts(i).Y, 0.0, corridorstate.CurrentStation, tmpAlgnOffset1)
                align.StationOffset(Pts(i + 1).X, Pts(i + 1).Y, 0.0, corridorstate.CurrentStation, tmpAlgnOffset2)

                If tmpAlgnOffset > tmpAlgnOffset1 And tmpAlgnOffset < tmpAlgnOffset2 Then
                    If Math.Abs(tmpAlgnOffset - tmpAlgnOffset1) > pavementToLaneLineTolerance And Math.Abs(tmpAlgnOffset - tmpAlgnOffset2) > pavementToLaneLineTolerance Then
                        Return True
                    End If
                End If
            Next

        End Using

        Return False
    End Function

    ''' <summary>
    ''' Computes each point's offset and keeps one by direction. "left" keeps the smallest
    ''' non-positive offset and "right" keeps the smallest non-negative offset. Any other direction
    ''' compares absolute values but stores the signed offset. When nothing qualifies, it returns
    ''' False and foundDistance is 999999999999999, which callers use only on True.
    ''' </summary>
    Public Function findClosestPoint(ByVal corridorstate As CorridorState, ByRef oAlignmentId As ObjectId, ByVal pts As Point3dCollection, ByVal searchDistance As Double, ByRef foundDistance As Double, ByRef direction As String, Optional ByVal allowDuplicatePt As Boolean = True) As Boolean

        'local declarations
        Dim connectorFound As Boolean = False
        Dim gDeltaMinimum As Double = 999999999999999
        Dim gDeltaPtIdx As Integer = 0

        'find the alignment offset of the point closest to the alignment
        Dim oTransMan As TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager
        Dim align As Alignment, tmpAlgnOffset As Double
        Using oTrans As Transaction = oTransMan.StartTransaction
            align = oTrans.GetObject(oAlignmentId, OpenMode.ForRead, False, True)

            For Each pt As Point3d In pts
                align.StationOffset(pt.X, pt.Y, 0.0, corridorstate.CurrentStation, tmpAlgnOffset)

                If direction.ToLower = "left" Then
                    If tmpAlgnOffset < gDeltaMinimum And tmpAlgnOffset <= 0.0 Then
                        gDeltaMinimum = tmpAlgnOffset
                        connectorFound = True
                    End If
                ElseIf direction.ToLower = "right" Then
                    If tmpAlgnOffset < gDeltaMinimum And tmpAlgnOffset >= 0.0 Then
                        gDeltaMinimum = tmpAlgnOffset
                        connectorFound = True
                    End If
                Else
                    If Math.Abs(tmpAlgnOffset) < gDeltaMinimum Then
                        gDeltaMinimum = tmpAlgnOffset
                        connectorFound = True
                    End If
                End If

            Next


        End Using

        foundDistance = gDeltaMinimum
        Return connectorFound
    End Function

    ''' <summary>
    ''' Walks pts in order by 2D distance to pt, with Z ignored. It advances while each point is
    ''' closer than the best so far and stops at the first point that is not closer, so it finds the
    ''' first local minimum in sequence order. For distances 5, 3 and 4, it stops at 4 and returns
    ''' pts(1) at distance 3. It returns True only when that distance is at least
    ''' searchDistanceMinimum and below searchDistance.
    ''' </summary>
    Public Function connectorFound(ByVal pt As Point3d, ByVal pts As Point3dCollection, ByVal searchDistance As Double, ByVal searchDistanceMinimum As Double, ByRef connectorPt As Point3d, ByRef foundIndex As Integer, Optional ByVal allowDuplicatePt As Boolean = True) As Boolean

        'local declarations
        Dim isFound As Boolean = False

        Dim gDeltaMinimum As Double = 999999999999999
        Dim gDeltaPtIdx As Integer = 0

        'find index to delta X of point on segment closest to point
        Dim ptX As New Point3d(pt.X, pt.Y, 0.0)
        For Each testPtX As Point3d In pts
            Dim testPtY As Point3d = New Point3d(testPtX.X, testPtX.Y, 0.0)

            Dim gCurDistance As Double = Math.Abs(testPtY.DistanceTo(ptX))
            If gCurDistance < gDeltaMinimum Then
                ' A point with the same X as pt still advances the index, but it updates the
                ' minimum only when allowDuplicatePt is True.
                If testPtX.X = pt.X Then
                    If allowDuplicatePt Then
                        gDeltaMinimum = gCurDistance
                    End If
                Else
                    gDeltaMinimum = gCurDistance
                End If
                gDeltaPtIdx += 1
            Else
                Exit For
            End If
        Next

        If gDeltaMinimum < searchDistance AndAlso gDeltaMinimum >= searchDistanceMinimum Then
            connectorPt = pts.Item(gDeltaPtIdx - 1)
            foundIndex = gDeltaPtIdx - 1
            Return True
        Else
            Return False
        End If

    End Function

#End Region

End Class
