' Builds one corridor cross-section: a concrete barrier or a noise-wall profile, plus an optional
' footing under it. GetInputParametersImplement registers the parameters with their defaults.
' DrawImplement reads them back from the same CorridorState collections by the same names, and
' uses the default whenever a lookup throws. It first adds a closed thirteen-point wall shape
' whose profile depends on InsertionPoint, then a footing shape chosen by FootingType that starts
' at the wall's first point. Side flips every horizontal step through one sign multiplier, so the
' wall and footing mirror together.
Option Explicit On
Option Strict On
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo
Imports ElsaNo.FDOTSAUtilities
Imports ElsaNo.CodesSpecific
Imports vb = Microsoft.VisualBasic
''' <summary>
''' Every dimension is hard-coded in DrawImplement; only the selectors, the insertion offset and the
''' code strings come from parameters.
''' </summary>
Public Class ZalbeTra
    Inherits SATemplate

#Region "Constants"
    ''' <summary>
    ''' Each integer selector defaults to 0. DrawImplement tests Side, InsertionPoint and WallHeight
    ''' against 1, FootingType against 1 to 3, and LLip against 0, so the default takes the "other
    ''' value" branch of each test.
    ''' </summary>
    Private Const SideDefault As Integer = 0
    Private Const InsertionPointDefault As Integer = 0
    Private Const WallHeightDefault As Integer = 0
    Private Const FootingTypeDefault As Integer = 0
    Private Const IncludeLLipDefault As Integer = 0
    Private Const InsertionOffsetDefault As Double = 0.0
    ''' <summary>
    ''' The code defaults are instance fields, not Const, because they are initialised from Codes
    ''' members when the object is created. DrawImplement appends each one to the matching
    ''' user-supplied code.
    ''' </summary>
    Private PointCodeDefault As String = Codes.Barrier.Code
    Private LinkCodeDefault As String = Codes.Barrier.Code
    Private BarrierShapeCodeDefault As String = Codes.Barrier.Code
    Private FootingPointCodeDefault As String = Codes.Footing.Code
    Private FootingLinkCodeDefault As String = Codes.Footing.Code
    Private FootingShapeCodeDefault As String = Codes.Footing.Code
#End Region

#Region "Overrides"

    ''' <summary>
    ''' Registers each parameter under the exact name that DrawImplement later looks up. If a key is
    ''' renamed here but not there, that lookup can throw and the draw quietly falls back to the
    ''' default.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        Dim parmsDbl As ParamDoubleCollection = corridorState.ParamsDouble
        Dim parmsLng As ParamLongCollection = corridorState.ParamsLong
        Dim parmString As ParamStringCollection = corridorState.ParamsString

        ' Five integer selectors, one distance and six code strings; the Integer defaults widen to
        ' the Long collection.
        parmsLng.Add("Side", SideDefault)
        parmsLng.Add("InsertionPoint", InsertionPointDefault)
        parmsLng.Add("WallHeight", WallHeightDefault)
        parmsLng.Add("FootingType", FootingTypeDefault)
        parmsLng.Add("LLip", IncludeLLipDefault)
        parmsDbl.Add("InsertionOffset", InsertionOffsetDefault)
        parmString.Add("PointCode", PointCodeDefault)
        parmString.Add("LinkCode", LinkCodeDefault)
        parmString.Add("BarrierShapeCode", BarrierShapeCodeDefault)
        parmString.Add("FootingPointCode", FootingPointCodeDefault)
        parmString.Add("FootingLinkCode", FootingLinkCodeDefault)
        parmString.Add("FootingShapeCode", FootingShapeCodeDefault)
    End Sub

    ''' <summary>
    ''' Builds the whole section in one pass: read parameters, add the wall points, links and shape,
    ''' then the footing. Every footing case anchors on Tpts(0), so the wall block must run before
    ''' the Select Case.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        Dim parmsLong As ParamLongCollection = corridorState.ParamsLong
        Dim parmsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim parmsString As ParamStringCollection = corridorState.ParamsString
        Dim points As PointCollection = corridorState.Points
        Dim links As LinkCollection = corridorState.Links
        Dim shapes As ShapeCollection = corridorState.Shapes
        ' Sign applied to every horizontal step. Side = 1 gives -1 and mirrors the section; any
        ' other value, including the default 0, keeps +1. For example, a 10/12 step becomes
        ' -0.8333 when Side is 1.
        Dim Directionmulti As Integer = 1
        Dim Side As Long
        ' Each read is wrapped so that a missing or unreadable parameter yields its default
        ' instead of aborting the draw.
        Try
            Side = parmsLong.Value("Side")
        Catch
            Side = SideDefault
        End Try
        If Side = 1 Then
            Directionmulti = -1
        End If

        Dim InsertionPoint As Long
        Try
            InsertionPoint = parmsLong.Value("InsertionPoint")
        Catch
            InsertionPoint = InsertionPointDefault
        End Try

        Dim WallHeight As Long
        Dim PostHeight As Double
        Try
            WallHeight = parmsLong.Value("WallHeight")
        Catch
            WallHeight = WallHeightDefault
        End Try
        ' Only WallHeight = 1 selects the 14 post height; every other value gives 8. PostHeight is
        ' reused later to pick the depth of the type 3 footing.
        If WallHeight <> 1 Then
            PostHeight = 8
        Else
            PostHeight = 14
        End If

        Dim FootingType As Long
        Try
            FootingType = parmsLong.Value("FootingType")
        Catch ex As Exception
            FootingType = FootingTypeDefault
        End Try

        Dim LLip As Long
        Try
            LLip = parmsLong.Value("LLip")
        Catch ex As Exception
            LLip = IncludeLLipDefault 'If there is no value for llip, set it to zero
        End Try

        Dim InsertionOffset As Double
        Try
            ' The offset is also multiplied by Directionmulti, so Side 1 with an offset of 2 puts
            ' Tpts(0) at -2.
            InsertionOffset = parmsDouble.Value("InsertionOffset")
        Catch
            InsertionOffset = InsertionOffsetDefault
        End Try

        Dim BarrierPointCode As String
        Try
            ' The user code is joined to the built-in default with a comma, the same separator
            ' later passed to FormatCodes, so both codes travel in one string. If the lookup
            ' throws, only the default is used.
            BarrierPointCode = parmsString.Value("PointCode") & "," & PointCodeDefault
        Catch ex As Exception
            BarrierPointCode = PointCodeDefault
        End Try

        Dim BarrierLinkCode As String
        Try
            BarrierLinkCode = parmsString.Value("LinkCode") & "," & LinkCodeDefault
        Catch ex As Exception
            BarrierLinkCode = LinkCodeDefault
        End Try

        Dim BarrierShapeCode As String
        Try
            BarrierShapeCode = parmsString.Value("BarrierShapeCode") & "," & BarrierShapeCodeDefault
        Catch ex As Exception
            BarrierShapeCode = BarrierShapeCodeDefault
        End Try

        Dim FootingPointCode As String
        Try
            FootingPointCode = parmsString.Value("FootingPointCode") & "," & FootingPointCodeDefault
        Catch ex As Exception
            FootingPointCode = FootingPointCodeDefault
        End Try

        Dim FootingLinkCode As String
        Try
            FootingLinkCode = parmsString.Value("FootingLinkCode") & "," & FootingLinkCodeDefault
        Catch ex As Exception
            FootingLinkCode = FootingLinkCodeDefault
        End Try

        Dim FootingShapeCode As String
        Try
            FootingShapeCode = parmsString.Value("FootingShapeCode") & "," & FootingShapeCodeDefault
        Catch ex As Exception
            FootingShapeCode = FootingShapeCodeDefault
        End Try

        ' An upper bound of 12 gives 13 slots: points 0 to 12, and links 0 to 12, where the last
        ' link closes back to point 0.
        Dim Tpts(12) As Point
        Dim Tlinks(12) As Link
        ' MinimumWidth = 1 + 4.75/12 = 67/48, about 1.3958. This equals the barrier's base width,
        ' because its horizontal steps 5/12 + 3/16 + 10/12 - 1.5/12 + 2.25/12 - 1.25/12 also sum
        ' to 67/48. The footings use it to reach the wall's far base corner.
        Dim MinimumWidth As Double = 1 + 4.75 / 12
        ' Any InsertionPoint other than 1 draws this barrier profile; only 1 draws the noise wall.
        If InsertionPoint <> 1 Then 'Barrier
            ' With Side 0, offset 0 and PostHeight 8, the points run (0,0), (0,0.25),
            ' (0.4167,0.8333), (0.6042,2.6667), (0.6042,8), (1.4375,8), (1.4375,7),
            ' (1.3125,6.875), (1.3125,2.6667), (1.5,2.6667), (1.5,1.6667), (1.3958,1.5625),
            ' (1.3958,0).
            Tpts(0) = points.Add(InsertionOffset * Directionmulti, 0, FormatCodes(BarrierPointCode, ","))
            Tpts(1) = points.Add(Tpts(0).Offset, Tpts(0).Elevation + 0.25, FormatCodes(BarrierPointCode, ","))
            Tpts(2) = points.Add(Tpts(1).Offset + (5 / 12) * Directionmulti, Tpts(1).Elevation + 7 / 12, FormatCodes(BarrierPointCode, ","))
            Tpts(3) = points.Add(Tpts(2).Offset + (3 / 16) * Directionmulti, Tpts(2).Elevation + 22 / 12, FormatCodes(BarrierPointCode, ","))
            ' Point 4 takes its height from Tpts(0), not from the previous point, so the top sits
            ' exactly PostHeight above the base whatever the lower steps add up to.
            Tpts(4) = points.Add(Tpts(3).Offset, Tpts(0).Elevation + PostHeight, FormatCodes(BarrierPointCode, ","))
            Tpts(5) = points.Add(Tpts(4).Offset + (10 / 12) * Directionmulti, Tpts(4).Elevation, FormatCodes(BarrierPointCode, ","))
            Tpts(6) = points.Add(Tpts(5).Offset, Tpts(5).Elevation - 1, FormatCodes(BarrierPointCode, ","))
            Tpts(7) = points.Add(Tpts(6).Offset - (1.5 / 12) * Directionmulti, Tpts(6).Elevation - 1.5 / 12, FormatCodes(BarrierPointCode, ","))
            ' Points 8 and 12 copy earlier elevations: point 8 levels the inner step with point 3,
            ' and point 12 drops the last edge onto the base line.
            Tpts(8) = points.Add(Tpts(7).Offset, Tpts(3).Elevation, FormatCodes(BarrierPointCode, ","))
            Tpts(9) = points.Add(Tpts(8).Offset + (2.25 / 12) * Directionmulti, Tpts(8).Elevation, FormatCodes(BarrierPointCode, ","))
            Tpts(10) = points.Add(Tpts(9).Offset, Tpts(9).Elevation - 1, FormatCodes(BarrierPointCode, ","))
            Tpts(11) = points.Add(Tpts(10).Offset - (1.25 / 12) * Directionmulti, Tpts(10).Elevation - 1.25 / 12, FormatCodes(BarrierPointCode, ","))
            Tpts(12) = points.Add(Tpts(11).Offset, Tpts(0).Elevation, FormatCodes(BarrierPointCode, ","))

            ' Links follow point order, so the outline is one continuous loop, and the shape is
            ' built from that closed chain.
            Tlinks(0) = links.Add(CType(Tpts(0), IPoint), CType(Tpts(1), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(1) = links.Add(CType(Tpts(1), IPoint), CType(Tpts(2), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(2) = links.Add(CType(Tpts(2), IPoint), CType(Tpts(3), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(3) = links.Add(CType(Tpts(3), IPoint), CType(Tpts(4), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(4) = links.Add(CType(Tpts(4), IPoint), CType(Tpts(5), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(5) = links.Add(CType(Tpts(5), IPoint), CType(Tpts(6), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(6) = links.Add(CType(Tpts(6), IPoint), CType(Tpts(7), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(7) = links.Add(CType(Tpts(7), IPoint), CType(Tpts(8), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(8) = links.Add(CType(Tpts(8), IPoint), CType(Tpts(9), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(9) = links.Add(CType(Tpts(9), IPoint), CType(Tpts(10), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(10) = links.Add(CType(Tpts(10), IPoint), CType(Tpts(11), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(11) = links.Add(CType(Tpts(11), IPoint), CType(Tpts(12), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(12) = links.Add(CType(Tpts(12), IPoint), CType(Tpts(0), IPoint), FormatCodes(BarrierLinkCode, ","))

            ' Both profiles use BarrierShapeCode, so the barrier and the noise wall differ only in
            ' geometry.
            Dim TShape As Shape = shapes.Add(Tlinks, FormatCodes(BarrierShapeCode, ","))
        Else  'Noise Wall

            ' The noise-wall profile starts with a MinimumWidth base edge and then climbs back
            ' toward the origin, so the sloped face sits at the far end. The same inputs give
            ' (0,0), (1.3958,0), (1.3958,0.25), (0.9792,0.8333), (0.7917,2.6667), (0.7917,8),
            ' (-0.0417,8), (-0.0417,7), (0.0833,6.8958), (0.0833,2.6667), (-0.0417,2.6667),
            ' (-0.0417,1.6667), (0,1.5625).
            Tpts(0) = points.Add(InsertionOffset * Directionmulti, 0, FormatCodes(BarrierPointCode, ","))
            Tpts(1) = points.Add(Tpts(0).Offset + MinimumWidth * Directionmulti, Tpts(0).Elevation, FormatCodes(BarrierPointCode, ","))
            Tpts(2) = points.Add(Tpts(1).Offset, Tpts(1).Elevation + 0.25, FormatCodes(BarrierPointCode, ","))
            Tpts(3) = points.Add(Tpts(2).Offset - (5 / 12) * Directionmulti, Tpts(2).Elevation + 7 / 12, FormatCodes(BarrierPointCode, ","))
            ' Point 4 is a fixed 32/12 above the base, and point 9 copies that height, so the
            ' inner ledge does not depend on the steps below it.
            Tpts(4) = points.Add(Tpts(3).Offset - (3 / 16) * Directionmulti, Tpts(0).Elevation + 32 / 12, FormatCodes(BarrierPointCode, ","))
            Tpts(5) = points.Add(Tpts(4).Offset, Tpts(0).Elevation + PostHeight, FormatCodes(BarrierPointCode, ","))
            Tpts(6) = points.Add(Tpts(5).Offset - (10 / 12) * Directionmulti, Tpts(5).Elevation, FormatCodes(BarrierPointCode, ","))
            Tpts(7) = points.Add(Tpts(6).Offset, Tpts(6).Elevation - 1, FormatCodes(BarrierPointCode, ","))
            Tpts(8) = points.Add(Tpts(7).Offset + (1.5 / 12) * Directionmulti, Tpts(7).Elevation - 1.25 / 12, FormatCodes(BarrierPointCode, ","))
            Tpts(9) = points.Add(Tpts(8).Offset, Tpts(4).Elevation, FormatCodes(BarrierPointCode, ","))
            Tpts(10) = points.Add(Tpts(9).Offset - (1.5 / 12) * Directionmulti, Tpts(9).Elevation, FormatCodes(BarrierPointCode, ","))
            Tpts(11) = points.Add(Tpts(10).Offset, Tpts(10).Elevation - 1, FormatCodes(BarrierPointCode, ","))
            ' Point 12 returns to the origin offset, which makes link 12 a vertical edge down to
            ' point 0.
            Tpts(12) = points.Add(Tpts(0).Offset, Tpts(11).Elevation - 1.25 / 12, FormatCodes(BarrierPointCode, ","))
            Tlinks(0) = links.Add(CType(Tpts(0), IPoint), CType(Tpts(1), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(1) = links.Add(CType(Tpts(1), IPoint), CType(Tpts(2), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(2) = links.Add(CType(Tpts(2), IPoint), CType(Tpts(3), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(3) = links.Add(CType(Tpts(3), IPoint), CType(Tpts(4), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(4) = links.Add(CType(Tpts(4), IPoint), CType(Tpts(5), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(5) = links.Add(CType(Tpts(5), IPoint), CType(Tpts(6), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(6) = links.Add(CType(Tpts(6), IPoint), CType(Tpts(7), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(7) = links.Add(CType(Tpts(7), IPoint), CType(Tpts(8), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(8) = links.Add(CType(Tpts(8), IPoint), CType(Tpts(9), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(9) = links.Add(CType(Tpts(9), IPoint), CType(Tpts(10), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(10) = links.Add(CType(Tpts(10), IPoint), CType(Tpts(11), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(11) = links.Add(CType(Tpts(11), IPoint), CType(Tpts(12), IPoint), FormatCodes(BarrierLinkCode, ","))
            Tlinks(12) = links.Add(CType(Tpts(12), IPoint), CType(Tpts(0), IPoint), FormatCodes(BarrierLinkCode, ","))

            Dim TShape As Shape = shapes.Add(Tlinks, FormatCodes(BarrierShapeCode, ","))
        End If

        ' FootingType 1, 2 and 3 each add one footing shape anchored at Tpts(0). Any other value,
        ' including the default 0, leaves the wall without a footing.
        Select Case FootingType
            Case Is = 1 'Cantilever
                Dim Bpts(7) As Point
                Dim Blinks(7) As Link
                ' ToeWidth is used as the vertical drop from the wall base to the slab top, and
                ' InsideHeight as the slab thickness; OutsideHeight and HeelWidth are applied as
                ' horizontal distances.
                Dim BaseWidth As Double = 7
                Dim HeelWidth As Double = 1
                Dim ToeWidth As Double = 1
                Dim InsideHeight As Double = 1
                Dim OutsideHeight As Double = 2.6


                Bpts(0) = points.Add(Tpts(0).Offset, Tpts(0).Elevation, FormatCodes(FootingPointCode, ","))
                ' Only InsertionPoint 0 gives a 2.6 projection behind the origin with a 3 heel;
                ' any other value swaps them to 3 and 2.6.
                If InsertionPoint = 0 Then
                    OutsideHeight = 2.6
                    HeelWidth = 3
                Else : OutsideHeight = 3 : HeelWidth = 2.6
                End If
                ' With Side 0 and InsertionPoint 0 the points are (0,0), (0,-1), (-2.6,-1),
                ' (-2.6,-2), (4.4,-2), (4.4,-1), (1.4,-1), (1.3958,0). With InsertionPoint 1 the
                ' slab runs from -3 to 4, and the heel still ends at 1.4.
                Bpts(1) = points.Add(Bpts(0).Offset, Bpts(0).Elevation - (ToeWidth), FormatCodes(FootingPointCode, ","))
                Bpts(2) = points.Add(Bpts(1).Offset - (OutsideHeight * Directionmulti), Bpts(1).Elevation, FormatCodes(FootingPointCode, ","))
                Bpts(3) = points.Add(Bpts(2).Offset, Bpts(2).Elevation - (InsideHeight), FormatCodes(FootingPointCode, ","))
                Bpts(4) = points.Add(Bpts(3).Offset + (BaseWidth * Directionmulti), Bpts(3).Elevation, FormatCodes(FootingPointCode, ","))
                Bpts(5) = points.Add(Bpts(4).Offset, Bpts(1).Elevation, FormatCodes(FootingPointCode, ","))
                Bpts(6) = points.Add(Bpts(5).Offset - (HeelWidth * Directionmulti), Bpts(5).Elevation, FormatCodes(FootingPointCode, ","))
                ' Point 7 closes the top at the wall's far base corner, MinimumWidth from point 0.
                Bpts(7) = points.Add(Bpts(0).Offset + (MinimumWidth * Directionmulti), Bpts(0).Elevation, FormatCodes(FootingPointCode, ","))

                Blinks(0) = links.Add(CType(Bpts(0), IPoint), CType(Bpts(1), IPoint), FormatCodes(FootingLinkCode, ","))
                Blinks(1) = links.Add(CType(Bpts(1), IPoint), CType(Bpts(2), IPoint), FormatCodes(FootingLinkCode, ","))
                Blinks(2) = links.Add(CType(Bpts(2), IPoint), CType(Bpts(3), IPoint), FormatCodes(FootingLinkCode, ","))
                ' Only the slab's bottom edge gets the extra Datum code.
                Blinks(3) = links.Add(CType(Bpts(3), IPoint), CType(Bpts(4), IPoint), FormatCodes(FootingLinkCode & ",Datum", ","))
                Blinks(4) = links.Add(CType(Bpts(4), IPoint), CType(Bpts(5), IPoint), FormatCodes(FootingLinkCode, ","))
                Blinks(5) = links.Add(CType(Bpts(5), IPoint), CType(Bpts(6), IPoint), FormatCodes(FootingLinkCode, ","))
                Blinks(6) = links.Add(CType(Bpts(6), IPoint), CType(Bpts(7), IPoint), FormatCodes(FootingLinkCode, ","))
                Blinks(7) = links.Add(CType(Bpts(7), IPoint), CType(Bpts(0), IPoint), FormatCodes(FootingLinkCode, ","))

                Dim ShapeH As Shape = shapes.Add(Blinks, FormatCodes(FootingShapeCode, ","))
            Case Is = 2
                ' A nonzero LLip draws the six-point outline; LLip 0, the default, draws the
                ' eight-point one below.
                If LLip <> 0 Then 'Cantilever Straight
                    Dim Bpts(5) As Point
                    Dim Blinks(5) As Link
                    ' InsideHeight is applied horizontally as the 7-long slab, and OutsideHeight
                    ' vertically as the 1-thick slab.
                    Dim BaseWidth As Double = 5.6
                    Dim InsideHeight As Double = 7
                    Dim OutsideHeight As Double = 1
                    Dim HeelHeight As Double = 3

                    If InsertionPoint <> 1 Then 'Outside
                        ' Outside trace with Side 0: (0,0), (0,-4), (7,-4), (7,-3), (1.4,-3),
                        ' (1.3958,0). The slab hangs below the wall and extends away from the
                        ' origin.
                        Bpts(0) = points.Add(Tpts(0).Offset, Tpts(0).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(1) = points.Add(Bpts(0).Offset, Bpts(0).Elevation - HeelHeight - OutsideHeight, FormatCodes(FootingPointCode, ","))
                        Bpts(2) = points.Add(Bpts(1).Offset + (InsideHeight * Directionmulti), Bpts(1).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(3) = points.Add(Bpts(2).Offset, Bpts(2).Elevation + OutsideHeight, FormatCodes(FootingPointCode, ","))
                        Bpts(4) = points.Add(Bpts(3).Offset - (BaseWidth * Directionmulti), Bpts(3).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(5) = points.Add(Bpts(0).Offset + (MinimumWidth * Directionmulti), Bpts(0).Elevation, FormatCodes(FootingPointCode, ","))
                    Else 'Inside
                        ' Inside trace: (0,0), (0,-3), (-5.6,-3), (-5.6,-4), (1.3958,-4),
                        ' (1.3958,0). Here the slab extends back behind the origin.
                        Bpts(0) = points.Add(Tpts(0).Offset, Tpts(0).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(1) = points.Add(Bpts(0).Offset, Bpts(0).Elevation - HeelHeight, FormatCodes(FootingPointCode, ","))
                        Bpts(2) = points.Add(Bpts(1).Offset - (BaseWidth * Directionmulti), Bpts(1).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(3) = points.Add(Bpts(2).Offset, Bpts(2).Elevation - OutsideHeight, FormatCodes(FootingPointCode, ","))
                        Bpts(4) = points.Add(Bpts(0).Offset + (MinimumWidth * Directionmulti), Bpts(3).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(5) = points.Add(Bpts(4).Offset, Bpts(0).Elevation, FormatCodes(FootingPointCode, ","))
                    End If

                    Blinks(0) = links.Add(CType(Bpts(0), IPoint), CType(Bpts(1), IPoint), FormatCodes(FootingLinkCode, ","))
                    Blinks(1) = links.Add(CType(Bpts(1), IPoint), CType(Bpts(2), IPoint), FormatCodes(FootingLinkCode, ","))
                    Blinks(2) = links.Add(CType(Bpts(2), IPoint), CType(Bpts(3), IPoint), FormatCodes(FootingLinkCode, ","))
                    Blinks(3) = links.Add(CType(Bpts(3), IPoint), CType(Bpts(4), IPoint), FormatCodes(FootingLinkCode, ","))
                    Blinks(4) = links.Add(CType(Bpts(4), IPoint), CType(Bpts(5), IPoint), FormatCodes(FootingLinkCode, ","))
                    Blinks(5) = links.Add(CType(Bpts(5), IPoint), CType(Bpts(0), IPoint), FormatCodes(FootingLinkCode, ","))

                    ' Datum is added after creation to whichever link forms the bottom edge: link
                    ' 1 in the outside outline, link 3 in the inside one.
                    If InsertionPoint <> 1 Then
                        Blinks(1).Codes.Add(Codes.Datum.Code)
                    Else
                        Blinks(3).Codes.Add(Codes.Datum.Code)
                    End If

                    Dim ShapeH As Shape = shapes.Add(Blinks, FormatCodes(FootingShapeCode, ","))
                Else 'Cantilever LLip
                    Dim Bpts(7) As Point
                    Dim Blinks(7) As Link
                    Dim BaseWidth As Double = 5.6
                    Dim InsideHeight As Double = 7
                    Dim OutsideHeight As Double = 1
                    Dim HeelHeight As Double = 3
                    ' Middle is a 0.25 step that sets the slab's near end back from the wall stem,
                    ' and it is also added to the slab length.
                    Dim Middle As Double = 0.25

                    If InsertionPoint <> 1 Then 'Outside
                        ' Outside trace: (0,0), (0,-3), (-0.25,-3), (-0.25,-4), (7,-4), (7,-3),
                        ' (1.4,-3), (1.3958,0).
                        Bpts(0) = points.Add(Tpts(0).Offset, Tpts(0).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(1) = points.Add(Bpts(0).Offset, Bpts(0).Elevation - HeelHeight, FormatCodes(FootingPointCode, ","))
                        Bpts(2) = points.Add(Bpts(1).Offset - (Middle * Directionmulti), Bpts(1).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(3) = points.Add(Bpts(2).Offset, Bpts(2).Elevation - OutsideHeight, FormatCodes(FootingPointCode, ","))
                        Bpts(4) = points.Add(Bpts(3).Offset + ((InsideHeight + Middle) * Directionmulti), Bpts(3).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(5) = points.Add(Bpts(4).Offset, Bpts(4).Elevation + OutsideHeight, FormatCodes(FootingPointCode, ","))
                        Bpts(6) = points.Add(Bpts(5).Offset - (BaseWidth * Directionmulti), Bpts(5).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(7) = points.Add(Bpts(0).Offset + (MinimumWidth * Directionmulti), Bpts(0).Elevation, FormatCodes(FootingPointCode, ","))
                    Else 'Inside
                        ' Inside trace: (0,0), (0,-3), (-5.6,-3), (-5.6,-4), (1.65,-4), (1.65,-3),
                        ' (1.4,-3), (1.3958,0).
                        Bpts(0) = points.Add(Tpts(0).Offset, Tpts(0).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(1) = points.Add(Bpts(0).Offset, Bpts(0).Elevation - HeelHeight, FormatCodes(FootingPointCode, ","))
                        Bpts(2) = points.Add(Bpts(1).Offset - BaseWidth * Directionmulti, Bpts(1).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(3) = points.Add(Bpts(2).Offset, Bpts(2).Elevation - OutsideHeight, FormatCodes(FootingPointCode, ","))
                        Bpts(4) = points.Add(Bpts(3).Offset + ((InsideHeight + Middle) * Directionmulti), Bpts(3).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(5) = points.Add(Bpts(4).Offset, Bpts(4).Elevation + OutsideHeight, FormatCodes(FootingPointCode, ","))
                        Bpts(6) = points.Add(Bpts(5).Offset - (Middle * Directionmulti), Bpts(5).Elevation, FormatCodes(FootingPointCode, ","))
                        Bpts(7) = points.Add(Bpts(0).Offset + (MinimumWidth * Directionmulti), Bpts(0).Elevation, FormatCodes(FootingPointCode, ","))
                    End If

                    Blinks(0) = links.Add(CType(Bpts(0), IPoint), CType(Bpts(1), IPoint), FormatCodes(FootingLinkCode, ","))
                    Blinks(1) = links.Add(CType(Bpts(1), IPoint), CType(Bpts(2), IPoint), FormatCodes(FootingLinkCode, ","))
                    Blinks(2) = links.Add(CType(Bpts(2), IPoint), CType(Bpts(3), IPoint), FormatCodes(FootingLinkCode, ","))
                    ' In both eight-point variants link 3 runs along the bottom, so Datum is set
                    ' here when the link is created.
                    Blinks(3) = links.Add(CType(Bpts(3), IPoint), CType(Bpts(4), IPoint), FormatCodes(FootingLinkCode & "," & Codes.Datum.Code, ","))
                    Blinks(4) = links.Add(CType(Bpts(4), IPoint), CType(Bpts(5), IPoint), FormatCodes(FootingLinkCode, ","))
                    Blinks(5) = links.Add(CType(Bpts(5), IPoint), CType(Bpts(6), IPoint), FormatCodes(FootingLinkCode, ","))
                    Blinks(6) = links.Add(CType(Bpts(6), IPoint), CType(Bpts(7), IPoint), FormatCodes(FootingLinkCode, ","))
                    Blinks(7) = links.Add(CType(Bpts(7), IPoint), CType(Bpts(0), IPoint), FormatCodes(FootingLinkCode, ","))

                    Dim ShapeH As Shape = shapes.Add(Blinks, FormatCodes(FootingShapeCode, ","))
                End If
            Case Is = 3
                Dim Bpts(3) As Point
                Dim Blinks(3) As Link
                Dim BaseHeight As Double = 6.5
                ' The depth follows the wall height: 8.5 for the 14 post and 6.5 otherwise. The
                ' exact comparison holds because PostHeight is only ever assigned 8 or 14.
                If PostHeight = 14 Then BaseHeight = 8.5

                ' A rectangle straight under the wall, (0,0), (0,-6.5), (1.3958,-6.5), (1.3958,0)
                ' with Side 0, whose bottom link carries Datum.
                Bpts(0) = points.Add(Tpts(0).Offset, Tpts(0).Elevation, FormatCodes(FootingPointCode, ","))
                Bpts(1) = points.Add(Bpts(0).Offset, Bpts(0).Elevation - BaseHeight, FormatCodes(FootingPointCode, ","))
                Bpts(2) = points.Add(Bpts(1).Offset + (MinimumWidth * Directionmulti), Bpts(1).Elevation, FormatCodes(FootingPointCode, ","))
                Bpts(3) = points.Add(Bpts(2).Offset, Bpts(0).Elevation, FormatCodes(FootingPointCode, ","))

                Blinks(0) = links.Add(CType(Bpts(0), IPoint), CType(Bpts(1), IPoint), FormatCodes(FootingLinkCode, ","))
                Blinks(1) = links.Add(CType(Bpts(1), IPoint), CType(Bpts(2), IPoint), FormatCodes(FootingLinkCode & "," & Codes.Datum.Code, ","))
                Blinks(2) = links.Add(CType(Bpts(2), IPoint), CType(Bpts(3), IPoint), FormatCodes(FootingLinkCode, ","))
                Blinks(3) = links.Add(CType(Bpts(3), IPoint), CType(Bpts(0), IPoint), FormatCodes(FootingLinkCode, ","))

                Dim ShapeH As Shape = shapes.Add(Blinks, FormatCodes(FootingShapeCode, ","))
        End Select

    End Sub

#End Region
End Class
