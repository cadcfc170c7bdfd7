' Shared helpers for subassemblies that run inside Civil 3D corridors. They cover geometry math
' (3D distance, 2D line intersection, shape area, link length and slope, angle conversion),
' station and slope text, and superelevation. For superelevation they read cross slopes from an
' alignment at the corridor's current station or derive shoulder slopes from a lane slope. Scan
' draws a line across the alignment at one station and collects the crossing points of the
' entities it meets, including entities found through resolved xrefs. GetAlignmentAndOrigin picks
' which alignment and origin a corridor state refers to, and the superelevation overload that
' takes a CorridorState builds on it. Scan needs the active document's editor and swaps
' HostApplicationServices.WorkingDatabase while it walks xrefs, so its Finally block must keep
' restoring the database captured before the scan.
Option Strict Off

Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil
Imports Db = Autodesk.AutoCAD.DatabaseServices
Imports Geom = Autodesk.AutoCAD.Geometry
Imports System.IO

''' <summary>
''' Every member is Shared except the three GetShoulderSE overloads, which are instance subs, so
''' callers need an instance only for those.
''' </summary>
Public Class FDOTSAUtilities
    Enum SideOption
        Inside = 0
        Outside = 1
    End Enum
    Enum SlopeDirection
        AwayFromCrown = 0
        TowardsCrown = 1
    End Enum
    Enum ShoulderSubbaseType
        Shoulder = 0
        Subbase = 1
    End Enum
    Enum RoundingBy
        ByLength = 0
        ByRadius = 1
    End Enum
    Enum RoundingOption
        NoneType = 0
        CircularType = 1
        ParabolicType = 2
    End Enum
    ''' <summary>
    ''' GetSuperElevation reads these numeric codes. Codes 1 to 8 name a fixed side and segment, and
    ''' codes 9 to 12 are resolved to the left or right segment by the insertion side passed in.
    ''' </summary>
    Enum SEType
        DoNotUse = 0
        RightInsideShoulder = 1
        RightOutsideShoulder = 2
        RightInsideLane = 3
        RightOutsideLane = 4
        LeftInsideShoulder = 5
        LeftOutsideShoulder = 6
        LeftInsideLane = 7
        LeftOutsideLane = 8
        CurrentSideInsideShoulder = 9
        CurrentSideOutsideShoulder = 10
        CurrentSideInsideLane = 11
        CurrentSideOutsideLane = 12
    End Enum
    Enum FillOrCut
        FillSituation = 0
        CutSituation = 1
        UndefinedSituation = 2
    End Enum
    Enum FoundOrNotFound
        NotFoundSituation = 0
        FoundSituation = 1
        UndefinedSituation = 2
    End Enum
    ''' <summary>
    ''' GetVersion falls back to R2005 when the corridor has no readable "Version" parameter.
    ''' GetVersionInt drops the first character of these strings and parses the rest, so "R2010"
    ''' becomes 2010.
    ''' </summary>
    Public Const R2010 As String = "R2010"
    Public Const R2009 As String = "R2009"
    Public Const R2008 As String = "R2008"
    Public Const R2007 As String = "R2007"
    Public Const R2006 As String = "R2006"
    Public Const R2005 As String = "R2005"

    Public Const Side As String = "Side"
    ''' <summary>
    ''' Integer side codes compared by GetSuperElevation, GetSide and LinkSlope. GetSide maps any
    ''' value other than these two to AlignmentSide.Both, so Both (2) below reaches that branch.
    ''' </summary>
    Public Const Left As Integer = 1
    Public Const Right As Integer = 0
    Public Const ITrue As Integer = 1
    Public Const IFalse As Integer = 0

    Public Const PI As Double = 3.141592653589793
    Public Const BigDistance As Double = 1000000.0
    Public Const dMakeNonVertical As Double = 0.001
    ''' <summary>
    ''' GetShoulderSE gives this -2% to the outside shoulder when the lane slope falls in the middle
    ''' positive bands.
    ''' </summary>
    Public Const dDefaultSlope As Double = -0.02

    Public Const Both As Integer = 2
    Public Const UserDefined As Integer = 1
    Public Const SEDefined As Integer = 0


    ''' <summary>
    ''' Euclidean distance: the square root of the summed squared differences of X, Y and Z. For
    ''' example, (0,0,0) to (3,4,0) gives 5. LinkLength calls it with Z set to zero on both points,
    ''' so the result there is a 2D length in offset and elevation.
    ''' </summary>
    Public Shared Function distanceBetweenPoints(ByVal pt1 As Point3d, ByVal pt2 As Point3d) As Double
        distanceBetweenPoints = Math.Pow(Math.Pow(pt1.X - pt2.X, 2) + Math.Pow(pt1.Y - pt2.Y, 2) + Math.Pow(pt1.Z - pt2.Z, 2), 0.5)

    End Function
    ''' <summary>
    ''' Runs Editor.SelectAll on the active document with a filter on one layer name, so the search
    ''' covers the whole drawing rather than a pick by the user. Any status other than OK, including
    ''' no matches, returns an empty collection rather than Nothing.
    ''' </summary>
    Public Shared Function GetEntitiesOnLayer(ByVal layerName As String) As ObjectIdCollection

        ' Get the current document and its editor

        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim m_ed As Editor = acDoc.Editor
        ' Set the filter
        Dim acSelFtrType(0) As TypedValue
        ' The filter holds one TypedValue, DXF layer name, placed at index 0 of the single-element
        ' array.
        acSelFtrType.SetValue(New Db.TypedValue(CInt(DxfCode.LayerName), layerName), 0)
        Dim selectionFilter As New SelectionFilter(acSelFtrType)
        Dim acSSPrompt As PromptSelectionResult = m_ed.SelectAll(selectionFilter)
        If acSSPrompt.Status = PromptStatus.OK Then
            Return New ObjectIdCollection(acSSPrompt.Value.GetObjectIds())
        End If
        Return New ObjectIdCollection
    End Function
    ''' <summary>
    ''' Formats a station as hundreds plus remainder. The station is ByRef, so the rounding is
    ''' written back into the caller's variable. Example with 2 decimals: 12345.678 rounds to
    ''' 12345.68, the dot sits at index 5, and "+" goes in at index 3, giving "123+45.68". The value
    ''' 1200 gets ".00" and becomes "12+00.00". Values whose dot is at index 2 or less, such as
    ''' 45.5, get no "+". Trailing zeros are not padded, so 12345.6 gives "123+45.6".
    ''' </summary>
    Public Shared Function ConvertStationValueToString(ByRef station As Double, ByVal decimalPlaces As Int32) As String

        station = Math.Round(station, decimalPlaces)
        Dim strStation As String
        strStation = station.ToString()
        ' A whole number prints with no decimal point. Adding ".00" guarantees that IndexOf finds
        ' a dot, so the "+" position can be computed.
        If Not strStation.Contains(".") Then
            strStation = strStation & ".00"
        End If

        Dim plusPos As Int32 = strStation.IndexOf(".")
        ' The "+" goes two characters before the decimal point. Negative stations keep their sign
        ' in front: -1234.5 becomes "-12+34.5".
        If plusPos > 2 Then
            strStation = strStation.Insert(plusPos - 2, "+")
        End If
        Return strStation

    End Function
    ''' <summary>
    ''' The slope arrives as text and is converted to Double implicitly, which Option Strict Off
    ''' allows. Text that is not numeric throws InvalidCastException at that conversion.
    ''' </summary>
    Public Shared Function ConvertSlopeValueToString(ByVal slope As String, ByVal decimalPlaces As Int32) As String
        Dim slopeText As String
        Dim slopeNumeric As Double = slope

        ' Rounding happens before scaling, so decimalPlaces applies to the fraction, not to the
        ' percent. For example, "0.0549" with 2 decimals rounds to 0.05 and prints as "5.00%".
        ' "-0.02" prints as "-2.00%".
        slopeNumeric = Math.Round(slopeNumeric, decimalPlaces)
        slopeNumeric = slopeNumeric * 100

        slopeText = slopeNumeric.ToString()
        If Not slopeText.Contains(".") Then
            slopeText = slopeText & ".00"
        End If
        ConvertSlopeValueToString = slopeText & "%"

    End Function

    ''' <summary>
    ''' Derives inside and outside shoulder slopes from one lane cross slope. Both shoulders start
    ''' at a normal crown (-6% undivided, -5% divided) and are then overridden by range. Select Case
    ''' takes the first matching Case from the top, so the out-of-range test must stay first and the
    ''' bands must stay in descending order. An out-of-range lane slope zeroes both shoulders and
    ''' sets errMsg but leaves errnum at 0, so callers that check only errnum will not see it.
    ''' </summary>
    Public Sub GetShoulderSE(ByVal dSlope As Double, ByVal dMaxRollover As Double, ByVal bDivided As Boolean, _
                                          ByRef dInsideShoulder As Double, ByRef dOutsideShoulder As Double, _
                                          Optional ByRef errnum As Integer = 0, _
                                          Optional ByRef errMsg As String = "")
        ' Shoulder Super Elevation
        ' Initialize the shoulders with a normal roof top.
        dInsideShoulder = -0.06
        dOutsideShoulder = -0.06
        If Not bDivided Then
            ' Undivided example: a lane slope of 0.07 falls in the ">0.05" band, giving inside
            ' 0.02 and outside -0.02. A slope of 0.03 with dMaxRollover 0.07 gives -0.04 on both
            ' shoulders. A slope of 0.01 exactly is not ">0.01", so it falls to ">= -0.06" and
            ' keeps the -6% crown. A slope of -0.08 copies -8% to both shoulders.
            Select Case dSlope
                Case Is < -0.1, Is > 0.1
                    errnum = 0
                    errMsg = "Lane SE cannot be < -10% or > 10%"
                    dInsideShoulder = 0.0
                    dOutsideShoulder = 0.0
                Case Is > 0.09
                    dInsideShoulder = 0.030
                    dOutsideShoulder = -0.030
                Case Is > 0.05
                    dInsideShoulder = 0.020
                    dOutsideShoulder = dDefaultSlope
                Case Is > 0.01
                    dInsideShoulder = dSlope - dMaxRollover
                    dOutsideShoulder = dInsideShoulder
                Case Is >= -0.06
                    ' Initialized before
                Case Is < -0.06
                    dInsideShoulder = dSlope
                    dOutsideShoulder = dSlope
                Case Else
                    ' Check to see if runaway super elevation happened
                    errnum = vbObjectError + 3
                    errMsg = "Unable to process left SE lane rate of " & dSlope.ToString()
                    dInsideShoulder = 0.0
                    dOutsideShoulder = 0.0
            End Select
        Else
            ' The divided branch uses a -5% crown and a ">0.020" threshold where the undivided
            ' branch uses ">0.01". It also applies Abs to dMaxRollover, while the undivided branch
            ' subtracts dMaxRollover as given.
            dInsideShoulder = -0.05
            dOutsideShoulder = -0.05
            Select Case dSlope
                Case Is < -0.1, Is > 0.1
                    errnum = 0
                    errMsg = "Lane SE cannot be < -10% or > 10%"
                    dInsideShoulder = 0.0
                    dOutsideShoulder = 0.0
                Case Is > 0.09
                    dInsideShoulder = 0.030
                    dOutsideShoulder = -0.030
                Case Is > 0.05
                    dInsideShoulder = 0.020
                    dOutsideShoulder = dDefaultSlope
                Case Is > 0.020
                    dInsideShoulder = dSlope - System.Math.Abs(dMaxRollover)
                    dOutsideShoulder = dInsideShoulder
                Case Is >= -0.05
                    ' Initialized before
                Case Is < -0.05
                    dInsideShoulder = dSlope
                    dOutsideShoulder = dSlope
                Case Else
                    ' Check to see if runaway super elevation happened
                    errnum = vbObjectError + 3
                    errMsg = "Unable to process left SE lane rate of " & dSlope.ToString()
                    dInsideShoulder = 0.0
                    dOutsideShoulder = 0.0
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Two-lane overload with a built-in rollover of 0.07 instead of a parameter. Out-of-range or
    ''' unprocessable slopes set that side's shoulders to the sentinel -99999 rather than 0. errnum
    ''' and errMsg are shared by both sides and are written left first, then right, so a right-side
    ''' problem overwrites the left-side message.
    ''' </summary>
    Public Sub GetShoulderSE(ByVal dSlopeLeft As Double, ByVal dSlopeRight As Double, _
                                         ByRef dLeftInsShldr As Double, ByRef dLeftOutShldr As Double, _
                                         ByRef dRightInsShldr As Double, ByRef dRightOutShldr As Double, _
                                         Optional ByRef errnum As Integer = 0, _
                                         Optional ByRef errMsg As String = "")

        ' Initialize the shoulders with a normal roof top.
        dLeftInsShldr = -0.06
        dLeftOutShldr = -0.06
        dRightInsShldr = -0.06
        dRightOutShldr = -0.06
        ' Example bands for the left side. A slope of 0.10 gives inside 0.03 and outside -0.03. A
        ' slope of 0.07 gives 0.02 and -0.02. A slope of 0.03 gives -0.04 on both. Slopes from
        ' -0.06 to 0.01 keep the -6% crown, and slopes below -0.06 copy the lane slope to both
        ' shoulders.
        Select Case dSlopeLeft
            Case Is < -0.1, Is > 0.1
                errnum = 0
                errMsg = "Left Lane SE cannot be < -10% or > 10%"
                dLeftInsShldr = -99999
                dLeftOutShldr = -99999
            Case Is > 0.09
                dLeftInsShldr = (dSlopeLeft - 0.07)
                dLeftOutShldr = -dLeftInsShldr
            Case Is >= 0.06
                dLeftInsShldr = 0.02
                dLeftOutShldr = dDefaultSlope
            ' In the band between 0.05 and 0.06, 4*s - 0.22 runs from -0.02 at 0.05, which matches
            ' s - 0.07 below it, up to 0.02 at 0.06, which matches the flat value above it. The
            ' inside shoulder therefore moves without a jump. For example, 0.055 gives 0.0.
            Case Is > 0.05
                dLeftInsShldr = 4 * dSlopeLeft - 0.22
                dLeftOutShldr = dDefaultSlope
            Case Is > 0.01
                dLeftInsShldr = (dSlopeLeft - 0.07)
                dLeftOutShldr = dLeftInsShldr
            Case Is >= -0.06
            ' Initialized before
            Case Is < -0.06
                dLeftInsShldr = dSlopeLeft
                dLeftOutShldr = dLeftInsShldr
            Case Else
                ' Check to see if runaway super elevation happened
                errnum = vbObjectError + 3
                errMsg = "Unable to process left SE lane rate of " & dSlopeLeft.ToString()
                dLeftInsShldr = -99999
                dLeftOutShldr = -99999
        End Select

        ' The right side goes through the same bands and writes only the right-hand outputs, so
        ' the two sides are evaluated independently.
        Select Case dSlopeRight
            Case Is < -0.1, Is > 0.1
                errnum = 0
                errMsg = "Left Lane SE cannot be < -10% or > 10%"
                dRightInsShldr = -99999
                dRightOutShldr = -99999
            Case Is > 0.09
                dRightInsShldr = (dSlopeRight - 0.07)
                dRightOutShldr = -dRightInsShldr
            Case Is >= 0.06
                dRightInsShldr = 0.02
                dRightOutShldr = dDefaultSlope
            Case Is > 0.05
                dRightInsShldr = 4 * dSlopeRight - 0.22
                dRightOutShldr = dDefaultSlope
            Case Is > 0.01
                dRightInsShldr = (dSlopeRight - 0.07)
                dRightOutShldr = dRightInsShldr
            Case Is >= -0.06
            ' Initialized before
            Case Is < -0.06
                dRightInsShldr = dSlopeRight
                dRightOutShldr = dRightInsShldr
            Case Else
                ' Check to see if runaway super elevation happened
                errnum = vbObjectError + 3
                errMsg = "Unable to process left SE lane rate of " & dSlopeRight.ToString()
                dRightInsShldr = -99999
                dRightOutShldr = -99999
        End Select
    End Sub

    ''' <summary>
    ''' Finds the corridor's alignment with GetAlignmentAndOrigin, reads the right and left
    ''' outside-lane cross slopes at the current station, and passes them to the two-lane overload.
    ''' The overload's bands and sentinel values then decide the four shoulder slopes.
    ''' </summary>
    Public Sub GetShoulderSE(ByVal corridorState As CorridorState, ByRef dLeftInsShldr As Double, ByRef dLeftOutShldr As Double, ByRef dRightInsShldr As Double, ByRef dRightOutShldr As Double, Optional ByRef errnum As CorridorError = 0, Optional ByRef errMsg As String = "")
        'Get the alignment
        Dim oAlignment As Alignment = Nothing
        Dim oAlignmentId As ObjectId
        Dim oOrigin As New Autodesk.Civil.DatabaseServices.PointInMem
        GetAlignmentAndOrigin(corridorState, oAlignmentId, oOrigin)
        Dim leftSlope As Double
        Dim rightSlope As Double
        'Get current Superelevations at the current station
        Dim tm As TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager
        ' The transaction only opens the alignment for read. The Using block ends it when the
        ' lookups finish, and no commit is needed to keep the values read.
        Dim myT As Transaction = tm.StartTransaction
        Using myT
            oAlignment = myT.GetObject(oAlignmentId, OpenMode.ForRead, False)
            rightSlope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, SuperelevationCrossSegmentType.RightOutLaneCrossSlope, True)
            leftSlope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, SuperelevationCrossSegmentType.LeftOutLaneCrossSlope, True)
            'Populate superelevations for inserted assembly
            GetShoulderSE(leftSlope, rightSlope, dLeftInsShldr, dLeftOutShldr, dRightInsShldr, dRightOutShldr, errnum, errMsg)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the distance from the width/offset target to the alignment at the given station on
    ''' the requested side. The point it lands on is returned through xOnTarget and yOnTarget. The
    ''' alignment is opened through TransactionManager.GetObject without starting a transaction, so
    ''' a caller's transaction must already be running. Any exception, for example from a bad id or
    ''' a target that does not reach the alignment, returns False, and the ByRef outputs may then be
    ''' unset or partly set.
    ''' </summary>
    Public Shared Function CalcSignedAlignmentOffsetToThisAlignment(ByVal thisAlignmentId As ObjectId, _
                                                                     ByVal stationOnThisAlignment As Double, _
                                                                     ByRef offsetTarget As WidthOffsetTarget, _
                                                                     ByVal enumSide As AlignmentSide, _
                                                                     ByRef offsetToThisAlignment As Double, _
                                                                     ByRef xOnTarget As Double, _
                                                                     ByRef yOnTarget As Double) As Boolean

        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim thisTrans As TransactionManager = db.TransactionManager
        Dim thisAlignment As Autodesk.Civil.DatabaseServices.Alignment
        Try
            thisAlignment = thisTrans.GetObject(thisAlignmentId, OpenMode.ForRead, False)
            offsetToThisAlignment = offsetTarget.GetDistanceToAlignment(thisAlignmentId, stationOnThisAlignment, enumSide, xOnTarget, yOnTarget)
            CalcSignedAlignmentOffsetToThisAlignment = True
        Catch
            CalcSignedAlignmentOffsetToThisAlignment = False
        End Try
    End Function

    ''' <summary>
    ''' Builds a line across the alignment at dStation, from dLeft to the left to dRight to the
    ''' right. It then selects the drawing's entities that match the layer, entity-type and XData
    ''' filters and passes them to GetIntersections, which appends the crossing points and entity
    ''' ids to cPts and cObjs in order of distance from the left end. With ScanXrefs set, it repeats
    ''' the selection for each resolved xref, using xref-prefixed layer names, and adds those hits
    ''' to the same collections.
    ''' </summary>
    Public Shared Sub Scan(ByVal align As Alignment, _
                        ByVal dStation As Double, _
                        ByVal dLeft As Double, _
                        ByVal dRight As Double, _
                        ByVal sLayer As String(), _
                        ByVal sEntities As String(), _
                        ByVal sXDataAppNames As String(), _
                        ByRef cPts As Point3dCollection, _
                        ByRef cObjs As ObjectIdCollection, _
                        ByVal ScanXrefs As Boolean, _
                        Optional ByRef xrefname As String = "")

        Dim n As Double = 0
        Dim e As Double = 0
        Dim z As Double = 0

        ' Left distances are passed as negative offsets. For example, dLeft 50 and dRight 40 give
        ' a line from offset -50 to offset +40, 90 units long. Both ends are placed at elevation
        ' 0.
        align.PointLocation(dStation, (-dLeft), 0, n, e, z)
        Dim pt1 As New Point3d(n, e, 0)

        align.PointLocation(dStation, dRight, 0, n, e, z)
        Dim pt2 As New Point3d(n, e, 0)

        '' Create a line that starts at Station, Left Offset and ends at Station, Right Offset.
        Dim pl As New Line(pt1, pt2)

        '' Start a scan of a single drawing
        Dim bt As BlockTable
        Dim btr As BlockTableRecord
        Dim replyFilter As New List(Of TypedValue)
        ' The filter is one "<and" group that holds a "<or" group for each non-empty list. For
        ' example, layers {"EOP","CL"} and entities {"LINE"} give <and <or EOP CL or> <or LINE or>
        ' and>. An empty array leaves its group out, so that criterion does not restrict the
        ' selection. A Nothing array throws on .Length.
        replyFilter.Add(New TypedValue(CInt(DxfCode.Operator), "<and"))
        '' Assign Layers
        If (sLayer.Length > 0) Then
            replyFilter.Add(New TypedValue(CInt(DxfCode.Operator), "<or"))
            For Each onLayer As String In sLayer
                replyFilter.Add(New TypedValue(CInt(DxfCode.LayerName), onLayer))
            Next
            replyFilter.Add(New TypedValue(CInt(DxfCode.Operator), "or>"))
        End If

        '' Assign Entity Types
        If (sEntities.Length > 0) Then
            replyFilter.Add(New TypedValue(CInt(DxfCode.Operator), "<or"))
            For Each onEnt As String In sEntities
                ' DxfCode.Start matches the DXF entity type name, such as "LINE" or "ARC".
                replyFilter.Add(New TypedValue(CInt(DxfCode.Start), onEnt))
            Next
            replyFilter.Add(New TypedValue(CInt(DxfCode.Operator), "or>"))
        End If

        '' Assign XData Application Names
        If (sXDataAppNames.Length > 0) Then
            replyFilter.Add(New TypedValue(CInt(DxfCode.Operator), "<or"))
            For Each onXData As String In sXDataAppNames
                ' ExtendedDataRegAppName keeps only entities that carry XData registered under one
                ' of these application names.
                replyFilter.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), onXData))
            Next
            replyFilter.Add(New TypedValue(CInt(DxfCode.Operator), "or>"))
        End If
        replyFilter.Add(New TypedValue(CInt(DxfCode.Operator), "and>"))

        '' Convert List of TypedValues to an Array
        Dim values As TypedValue() = replyFilter.ToArray()

        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document
        Dim ed As Editor

        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ed = doc.Editor
        ' The crossing line is appended to model space before any intersection test, because
        ' GetIntersections calls Entity.IntersectWith with this line as the other operand.
        bt = doc.Database.BlockTableId.GetObject(OpenMode.ForWrite)
        btr = bt(BlockTableRecord.ModelSpace).GetObject(OpenMode.ForWrite)
        btr.AppendEntity(pl)
        Using myT As Transaction = doc.Database.TransactionManager.StartTransaction()
            myT.AddNewlyCreatedDBObject(pl, True)
        End Using

        ' Start Scan
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database = HostApplicationServices.WorkingDatabase

        Try
            Dim oFilter As New SelectionFilter(values)

            Dim pts As New Point3dCollection
            pts.Add(pt1)
            pts.Add(pt2)

            ''Get the objects in drawing that match the selection filter.
            Dim oStationSelection As PromptSelectionResult = ed.SelectAll(oFilter)

            ' 5100 is the numeric value of PromptStatus.OK. Any other status, such as no entities
            ' matched, skips the intersection pass for the host drawing.
            If oStationSelection.Status = 5100 Then
                Dim ss As SelectionSet = oStationSelection.Value
                ''Find intersections of features lines with this perpendicular line(s).
                Call FDOTSAUtilities.GetIntersections(cPts, cObjs, ss, db, pl)
            End If
            If ScanXrefs Then
                Try
                    Dim xdb As Autodesk.AutoCAD.DatabaseServices.Database
                    xdb = doc.Database
                    Using tr As Transaction = xdb.TransactionManager.StartTransaction()
                        Dim bt2 As Autodesk.AutoCAD.DatabaseServices.BlockTable
                        bt2 = DirectCast(tr.GetObject(xdb.BlockTableId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTable)
                        ' Every block table record is visited. Only those that come from an
                        ' external reference and are resolved get a database to scan.
                        For Each btrId As Autodesk.AutoCAD.DatabaseServices.ObjectId In bt2
                            Dim btr2 As BlockTableRecord
                            btr2 = DirectCast(tr.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)

                            ' '' Look for Xrefs
                            If btr2.IsFromExternalReference Then
                                If btr2.IsResolved Then
                                    Dim btrXdb As Autodesk.AutoCAD.DatabaseServices.Database = btr2.GetXrefDatabase(True)
                                    xrefname = ""
                                    If Not (btrXdb Is Nothing) Then
                                        ' The xref database is made the working database while its
                                        ' entities are processed. It is set back to db after each
                                        ' xref, and again in the outer Finally if an exception
                                        ' interrupts the loop.
                                        HostApplicationServices.WorkingDatabase = btrXdb

                                        '' Scan the Xref
                                        Dim xrefModelName As String = System.IO.Path.GetFileNameWithoutExtension(btrXdb.Filename)

                                        Dim replyFilter2 As New List(Of TypedValue)
                                        replyFilter2.Add(New TypedValue(CInt(DxfCode.Operator), "<and"))
                                        '' Assign Layers
                                        If (sLayer.Length > 0) Then
                                            replyFilter2.Add(New TypedValue(CInt(DxfCode.Operator), "<or"))
                                            For Each onLayer As String In sLayer
                                                replyFilter2.Add(New TypedValue(CInt(DxfCode.LayerName), xrefModelName & "|" & onLayer))
                                            Next
                                            replyFilter2.Add(New TypedValue(CInt(DxfCode.Operator), "or>"))
                                        End If

                                        '' Assign Entity Types
                                        If (sEntities.Length > 0) Then
                                            replyFilter2.Add(New TypedValue(CInt(DxfCode.Operator), "<or"))
                                            For Each onEnt As String In sEntities
                                                replyFilter2.Add(New TypedValue(CInt(DxfCode.Start), onEnt))
                                            Next
                                            replyFilter2.Add(New TypedValue(CInt(DxfCode.Operator), "or>"))
                                        End If

                                        '' Assign XData Application Names
                                        If (sXDataAppNames.Length > 0) Then
                                            replyFilter2.Add(New TypedValue(CInt(DxfCode.Operator), "<or"))
                                            For Each onXData As String In sXDataAppNames
                                                replyFilter2.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), onXData))
                                            Next
                                            replyFilter2.Add(New TypedValue(CInt(DxfCode.Operator), "or>"))
                                        End If
                                        replyFilter2.Add(New TypedValue(CInt(DxfCode.Operator), "and>"))

                                        '' Convert List of TypedValues to an Array
                                        Dim values2 As TypedValue() = replyFilter2.ToArray()


                                        Dim oFilter2 As New SelectionFilter(values2)

                                        '' Get the objects in drawing that match the selection filter.
                                        Dim oStationSelection2 As PromptSelectionResult = ed.SelectAll(oFilter2)

                                        If oStationSelection2.Status = 5100 Then

                                            Dim ss As SelectionSet = oStationSelection2.Value
                                            '' Find intersections of features lines with this perpendicular line(s).
                                            Call FDOTSAUtilities.GetIntersections(cPts, cObjs, ss, btrXdb, pl)
                                        End If
                                        HostApplicationServices.WorkingDatabase = db
                                    End If
                                End If
                            End If
                        Next
                    End Using
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Exception Scanning XRef in PELTELINUtilities.Scan routine: " & ex.Message)
                End Try
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Exception PELTELINUtilities.Scan routine" & ex.Message)
        Finally
            '' Restore the original working database
            HostApplicationServices.WorkingDatabase = db
        End Try

    End Sub

    ''' <summary>
    ''' For each selected entity on a layer that is not frozen or off, and that is itself visible,
    ''' finds where it crosses oLine. Each point is inserted into cPts in ascending distance from
    ''' oLine.StartPoint, and the entity id goes into cObjs at the same index, so the two
    ''' collections must come in parallel and already sorted. An entity that crosses twice adds its
    ''' id twice. A failure on one entity shows a message and the loop moves on to the next.
    ''' </summary>
    Public Shared Sub GetIntersections(ByRef cPts As Point3dCollection, ByRef cObjs As ObjectIdCollection, ByVal ss As SelectionSet, ByVal db As Database, ByVal oLine As Line)

        Dim ftrLine As Autodesk.AutoCAD.DatabaseServices.Entity = Nothing
        Dim tm As TransactionManager = db.TransactionManager
        Dim fPts As Point3dCollection
        Dim lLines As New List(Of Autodesk.AutoCAD.DatabaseServices.Entity)    'Keep a list of the intersected objects

        Try
            Using myT As Transaction = tm.StartTransaction()
                If Not ss Is Nothing Then
                    For i As Integer = 0 To ss.Count - 1
                        Try
                            ftrLine = myT.GetObject(ss(i).ObjectId, _
                                    OpenMode.ForRead, False, True)
                            Dim layerID As ObjectId = ftrLine.LayerId
                            ' The layer record is opened with openErased True, like the entity
                            ' itself, so entities on an erased layer record are still read here
                            ' rather than throwing.
                            Dim layerInfo As LayerTableRecord = myT.GetObject(layerID, OpenMode.ForRead, False, True)

                            ' ''Only use objects on layers that are not frozen or turned off, and that are visible.
                            If Not layerInfo.IsFrozen AndAlso Not layerInfo.IsOff _
                                    AndAlso ftrLine.Visible Then

                                fPts = New Point3dCollection

                                Dim nv As New Vector3d(0.0, 0.0, 1.0)
                                Dim orig As New Point3d(0.0, 0.0, 0.0)
                                Dim pnl As New Plane(orig, nv)
                                Dim gsMarker As Integer = 0
                                Dim pSel As IntPtr = CType(gsMarker, IntPtr)

                                ' OnBothOperands keeps only points that lie on both the entity and
                                ' the crossing line, with no extension. Passing a plane uses the
                                ' overload that projects both onto the XY plane, so differences in
                                ' elevation do not stop a crossing from being found.
                                ftrLine.IntersectWith(oLine, _
                                        Intersect.OnBothOperands, _
                                        pnl, fPts, _
                                        IntPtr.Zero, IntPtr.Zero)

                                If Not fPts Is Nothing Then
                                    For Each xPt As Point3d In fPts
                                        Dim Added As Boolean = False
                                        If cPts.Count > 0 Then
                                            Dim pk As Integer = 0
                                            ' Insertion sort by plan distance from the line's
                                            ' start, the left end. For example, with existing
                                            ' points at distances 2 and 8, a new point at 5 goes
                                            ' in at index 1, giving 2, 5, 8. The strict "<" places
                                            ' a point at the same distance as an existing one
                                            ' after it.
                                            Dim pPt As Point3d = oLine.StartPoint
                                            Dim pDist As Double = pPt.DistanceTo(xPt)
                                            For pk = 0 To cPts.Count - 1
                                                If pDist < pPt.DistanceTo(cPts.Item(pk)) Then
                                                    cPts.Insert(pk, xPt)
                                                    cObjs.Insert(pk, ftrLine.ObjectId)
                                                    Added = True
                                                    lLines.Add(ftrLine)
                                                    Exit For
                                                End If
                                            Next
                                        End If 'If cPts.

                                        ' A point farther than every existing one, or the first
                                        ' point in an empty collection, is appended at the end.
                                        If Not Added Then
                                            cPts.Add(xPt)
                                            cObjs.Add(ftrLine.ObjectId)
                                            lLines.Add(ftrLine)
                                        End If
                                    Next

                                End If 'If fPts
                            End If 'checking the layer of the draw feature.
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            MsgBox("Exception in PELTELINUtilities.GetIntersections routine" & ex.Message, MsgBoxStyle.Exclamation)
                        End Try ''safety net
                    Next ' loop for each feature line.
                End If
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Exception in PELTELINUtilities.GetIntersections routine" & ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Finds the crossings of featureLine, extended as needed, with stationLine. pts is replaced
    ''' with a new collection first, so a failure leaves the caller with an empty collection rather
    ''' than stale points.
    ''' </summary>
    Private Shared Sub IntersectWith(ByVal stationLine As Autodesk.Civil.DatabaseServices.Entity, _
            ByVal featureLine As Autodesk.Civil.DatabaseServices.Entity, _
            ByRef pts As Point3dCollection)
        'Convert the entities like polylines and arcs so they can be used
        'in a subsequent call to the IntersectWith function.
        Try
            pts = New Point3dCollection

            Dim copy_stationLine As Autodesk.Civil.DatabaseServices.Entity = stationLine.Clone()
            Dim copy_FeatureLine As Autodesk.Civil.DatabaseServices.Entity = featureLine.Clone()

            'Move both entities near the origin before intersecting them,
            'then move the intersection points back to the original coordinates.

            Dim xCord As Double = copy_stationLine.Bounds.Value.MinPoint.X
            Dim yCord As Double = copy_stationLine.Bounds.Value.MinPoint.Y
            Dim vS As New Vector3d(-xCord, -yCord, 0)
            ' Both clones are shifted by the same vector. For example, if the minimum point is
            ' (500000, 2000000), the copies move by (-500000, -2000000), and a hit found at (12,
            ' 3) is reported as (500012, 2000003).
            Dim matrix As Matrix3d = Matrix3d.Displacement(vS)
            copy_stationLine.TransformBy(matrix)
            copy_FeatureLine.TransformBy(matrix)

            Dim vE As New Vector3d(xCord, yCord, 0)
            ' Compute the displacement
            Dim translationRef As Matrix3d = Matrix3d.Displacement(vE)

            Dim nv As New Vector3d(0.0, 0.0, 1.0)
            Dim orig As New Point3d(0.0, 0.0, 0.0)
            Dim pnl As New Plane(orig, nv)

            ' ExtendThis extends only the calling entity, here the feature-line copy. The
            ' station-line copy is used as drawn.
            copy_FeatureLine.IntersectWith(copy_stationLine, _
                    Intersect.ExtendThis, _
                    pnl, _
                    pts, _
                    IntPtr.Zero, IntPtr.Zero)
            Dim i As Integer
            For i = 0 To pts.Count - 1
                'back to original coordinates
                pts.Item(i) = pts.Item(i).TransformBy(translationRef)
            Next
            copy_stationLine.Dispose()
            copy_FeatureLine.Dispose()

        Catch ex As System.Exception
            MsgBox("Exception in PELTELINUtilities.IntersectWith method: """ + ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Walks every object id in btr and opens only those whose runtime class is exactly
    ''' SurveyFigure, Arc, Polyline or Line. The test is equality, so classes derived from these are
    ''' not matched. Matches on a listed layer are added to objIDs. The caller owns tr, which must
    ''' be active, and btr must already be open in it.
    ''' </summary>
    Public Shared Sub ScanDB(ByVal layers() As String, _
                             ByVal entities() As String, _
                             ByRef objIDs As ObjectIdCollection, _
                             ByVal btr As BlockTableRecord, _
                             ByVal tr As Transaction)
        ' ''---------------------------------------------------------------------------------------------------------------------------------------
        ' '' Collects the entities of the given layers from the block table record.
        ' ''---------------------------------------------------------------------------------------------------------------------------------------

        Dim linePt As Db.Entity

        For Each objId As ObjectId In btr
            ''Find objects of the correct type.
            If objId.ObjectClass = RXObject.GetClass(GetType(Autodesk.Civil.DatabaseServices.SurveyFigure)) _
                        OrElse objId.ObjectClass = RXObject.GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.Arc)) _
                        OrElse objId.ObjectClass = RXObject.GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.Polyline)) _
                        OrElse objId.ObjectClass = RXObject.GetClass(GetType(Autodesk.AutoCAD.DatabaseServices.Line)) Then

                linePt = TryCast(tr.GetObject(objId, OpenMode.ForRead), Db.Entity)

                If Not linePt Is Nothing Then

                    ' InLayerList compares without case and ignores any "xref|" prefix, so xref
                    ' entities match a bare layer name.
                    If InLayerList(linePt, layers) Then
                        objIDs.Add(objId)
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns one cross slope at the corridor's current station. The first Select turns codes 1 to
    ''' 8 into segment types. The second handles the current-side codes 9 to 12, choosing the left
    ''' segment when side equals Left and the right segment for any other value. Only a successful
    ''' lookup clears the error flag. A lookup the alignment cannot answer, DoNotUse (0) and any
    ''' unmatched code all throw SuperElevationEvaluationException. For code 0 the message is the
    ''' initial "Invalid ..." text, because that case sets crossSlope without clearing the flag.
    ''' </summary>
    Public Shared Function GetSuperElevation(ByVal oCorridorState As CorridorState, ByVal oAlignment As Alignment, ByVal side As Integer, ByVal SEIndex As Integer) As Double
        Dim crossSlope As Double
        Dim sMessage As String
        sMessage = "Invalid SuperElevation Cross Slope Type entered: " + SEIndex.ToString
        Dim error_Renamed As Boolean = True
        ' Map the SE type to the cross segment type
        Select Case SEIndex
            Case SEType.RightInsideShoulder
                SEIndex = SuperelevationCrossSegmentType.RightInShoulderCrossSlope
            Case SEType.RightOutsideShoulder
                SEIndex = SuperelevationCrossSegmentType.RightOutShoulderCrossSlope
            Case SEType.RightInsideLane
                SEIndex = SuperelevationCrossSegmentType.RightInLaneCrossSlope
            Case SEType.RightOutsideLane
                SEIndex = SuperelevationCrossSegmentType.RightOutLaneCrossSlope
            Case SEType.LeftInsideShoulder
                SEIndex = SuperelevationCrossSegmentType.LeftInShoulderCrossSlope
            Case SEType.LeftOutsideShoulder
                SEIndex = SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope
            Case SEType.LeftInsideLane
                SEIndex = SuperelevationCrossSegmentType.LeftInLaneCrossSlope
            Case SEType.LeftOutsideLane
                SEIndex = SuperelevationCrossSegmentType.LeftOutLaneCrossSlope
        End Select
        ' Map the current side SE types by the side of insertion
        If side = Left Then
            Select Case SEIndex
                Case SEType.CurrentSideInsideLane
                    SEIndex = SuperelevationCrossSegmentType.LeftInLaneCrossSlope
                Case SEType.CurrentSideInsideShoulder
                    SEIndex = SuperelevationCrossSegmentType.LeftInShoulderCrossSlope
                Case SEType.CurrentSideOutsideLane
                    SEIndex = SuperelevationCrossSegmentType.LeftOutLaneCrossSlope
                Case SEType.CurrentSideOutsideShoulder
                    SEIndex = SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope
            End Select
        Else
            Select Case SEIndex
                Case SEType.CurrentSideInsideLane
                    SEIndex = SuperelevationCrossSegmentType.RightInLaneCrossSlope
                Case SEType.CurrentSideInsideShoulder
                    SEIndex = SuperelevationCrossSegmentType.RightInShoulderCrossSlope
                Case SEType.CurrentSideOutsideLane
                    SEIndex = SuperelevationCrossSegmentType.RightOutLaneCrossSlope
                Case SEType.CurrentSideOutsideShoulder
                    SEIndex = SuperelevationCrossSegmentType.RightOutShoulderCrossSlope
            End Select
        End If
        'Get Lane or Shoulder Superelevation
        Select Case SEIndex
            Case SEType.DoNotUse
                crossSlope = -1.0

            Case SuperelevationCrossSegmentType.RightInShoulderCrossSlope  'Right Inside Shoulder
                Try

                    crossSlope = oAlignment.GetCrossSlopeAtStation(oCorridorState.CurrentStation, SuperelevationCrossSegmentType.RightInShoulderCrossSlope, True)

                    error_Renamed = False

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    error_Renamed = True
                    sMessage = " Right Inside Shoulder SE not defined "
                End Try

            Case SuperelevationCrossSegmentType.RightOutShoulderCrossSlope  'Right Outside Shoulder
                Try
                    crossSlope = oAlignment.GetCrossSlopeAtStation(oCorridorState.CurrentStation, SuperelevationCrossSegmentType.RightOutShoulderCrossSlope, True)
                    error_Renamed = False
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    error_Renamed = True
                    sMessage = " Right Outside Shoulder SE not defined "
                End Try

            Case SuperelevationCrossSegmentType.RightInLaneCrossSlope  'Right Inside Lane
                Try
                    crossSlope = oAlignment.GetCrossSlopeAtStation(oCorridorState.CurrentStation, SuperelevationCrossSegmentType.RightInLaneCrossSlope, True)
                    error_Renamed = False
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    error_Renamed = True
                    sMessage = " Right Inside Lane SE not defined "
                End Try

            Case SuperelevationCrossSegmentType.RightOutLaneCrossSlope  'Right Outside Lane
                Try
                    crossSlope = oAlignment.GetCrossSlopeAtStation(oCorridorState.CurrentStation, SuperelevationCrossSegmentType.RightOutLaneCrossSlope, True)
                    error_Renamed = False
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    error_Renamed = True
                    sMessage = " Right Outside Lane SE not defined "
                End Try

            Case SuperelevationCrossSegmentType.LeftInShoulderCrossSlope 'Left Inside Shoulder
                Try
                    crossSlope = oAlignment.GetCrossSlopeAtStation(oCorridorState.CurrentStation, SuperelevationCrossSegmentType.LeftInShoulderCrossSlope, True)
                    error_Renamed = False
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    error_Renamed = True
                    sMessage = " Left Inside Shoulder SE not defined "
                End Try

            Case SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope 'Left Outside Shoulder
                Try
                    crossSlope = oAlignment.GetCrossSlopeAtStation(oCorridorState.CurrentStation, SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope, True)
                    error_Renamed = False
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    error_Renamed = True
                    sMessage = " Left Outside Shoulder SE not defined "
                End Try

            Case SuperelevationCrossSegmentType.LeftInLaneCrossSlope 'Left Inside Lane
                Try
                    crossSlope = oAlignment.GetCrossSlopeAtStation(oCorridorState.CurrentStation, SuperelevationCrossSegmentType.LeftInLaneCrossSlope, True)
                    error_Renamed = False
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    error_Renamed = True
                    sMessage = " Left Inside Lane SE not defined "
                End Try

            Case SuperelevationCrossSegmentType.LeftOutLaneCrossSlope  'Left Outside Lane
                Try
                    crossSlope = oAlignment.GetCrossSlopeAtStation(oCorridorState.CurrentStation, SuperelevationCrossSegmentType.LeftOutLaneCrossSlope, True)
                    error_Renamed = False
                Catch ex1 As Autodesk.AutoCAD.Runtime.Exception
                    error_Renamed = True
                    sMessage = " Left Outside Lane SE not defined "
                End Try
        End Select
        If Not error_Renamed Then
            Return crossSlope
        Else
            Throw New SuperElevationEvaluationException(sMessage)
        End If

    End Function

    ''' <summary>
    ''' Normalizes a delimited code list. The text is trimmed and all double quotes are removed.
    ''' Empty input returns a one-element array holding "". Input with no separator comes back as
    ''' one untrimmed element. Otherwise empty entries are dropped, duplicates are removed in
    ''' first-seen order, and each survivor is trimmed. For example, "A,B,,A" gives {"A","B"}. The
    ''' duplicate check runs before trimming, so "A, A" gives {"A","A"}, and "," gives an empty
    ''' array.
    ''' </summary>
    Public Shared Function FormatCodes(ByVal sCodes As String, Optional ByVal separator As String = ",") As String()
        sCodes = sCodes.Trim()
        sCodes = sCodes.Replace("""", "")
        If sCodes = "" Then
            Dim codes(0) As String
            codes(0) = ""
            Return codes
        End If

        Dim uniqueCodesList As List(Of String) = New List(Of String)()
        Dim asTypes() As String = sCodes.Split(separator)
        If asTypes.Count < 2 Then
            Return asTypes
        End If

        Dim i As Integer
        For i = 0 To asTypes.Count - 1
            If asTypes(i) <> String.Empty Then
                If Not uniqueCodesList.Contains(asTypes(i)) Then
                    uniqueCodesList.Add(asTypes(i))
                End If
            End If
        Next

        Dim index As Integer = 0
        ' ReDim to Count - 1 gives exactly Count slots. When every entry was empty, Count is 0 and
        ' the result is a zero-length array.
        ReDim asTypes(uniqueCodesList.Count - 1)
        For Each code As String In uniqueCodesList
            asTypes(index) = code.Trim()
            index = index + 1
        Next

        Return asTypes
    End Function

    ''' <summary>
    ''' True when the entity's layer equals any name in the list, ignoring case. Everything up to
    ''' and including the first "|" is stripped first, so the xref layer "Roadway|EOP" matches
    ''' "eop". An empty list returns False. The loop does not stop at the first match, but the
    ''' result is the same.
    ''' </summary>
    Public Shared Function InLayerList(ByVal ent As Db.Entity, ByVal layers As String()) As Boolean

        Dim inList As Boolean = False
        Dim entLayer As String = ent.Layer.ToLower
        Dim pipePos As Integer = entLayer.IndexOf("|")
        If pipePos >= 0 Then
            entLayer = entLayer.Substring(pipePos + 1)
        End If

        For Each layer As String In layers
            If layer.ToLower = entLayer Then
                inList = True
            End If
        Next
        Return inList

    End Function
    ''' <summary>
    ''' Compares the entity's DXF class name, such as "line" or "arc", with each listed name,
    ''' ignoring case, and returns True when any matches.
    ''' </summary>
    Public Shared Function InEntityList(ByVal ent As Autodesk.Civil.DatabaseServices.Entity, ByVal entities As String()) As Boolean
        Dim inList As Boolean = False
        Dim entType As String = ent.Id.ObjectClass.DxfName.ToLower
        For Each entity As String In entities
            If entType = entity.ToLower Then
                inList = True
            End If
        Next
        Return inList
    End Function
    ''' <summary>
    ''' Records the exception on the corridor at Error level, with code vbObjectError + 1 cast to
    ''' CorridorError and the exception's Message and Source. Both arguments are checked for Nothing
    ''' first, so a missing argument throws ArgumentNullException instead of recording anything.
    ''' </summary>
    Public Shared Sub RecordError(ByVal corridorState As CorridorState, ByVal e As System.Exception)
        If (corridorState Is Nothing) Then
            Throw New ArgumentNullException("corridorState")
        End If

        If (e Is Nothing) Then
            Throw New ArgumentNullException("e")
        End If

        ' Retaining old error number
        corridorState.RecordError(CType(vbObjectError + 1, CorridorError), Autodesk.Civil.Runtime.CorridorErrorLevel.Error, e.Message, e.Source, True)
    End Sub

    ''' <summary>
    ''' Same as the RecordError overload below but at Warning level. The caller supplies the code,
    ''' message and source unchanged.
    ''' </summary>
    Public Shared Sub RecordWarning(ByVal corridorState As CorridorState, ByVal corridorError As CorridorError, _
                                    ByVal message As String, ByVal source As String)
        If (corridorState Is Nothing) Then
            Throw New ArgumentNullException("corridorState")
        End If

        corridorState.RecordError(corridorError, Autodesk.Civil.Runtime.CorridorErrorLevel.Warning, message, source, True)
    End Sub


    ''' <summary>
    ''' Records a caller-supplied code, message and source at Error level. Only corridorState is
    ''' checked for Nothing.
    ''' </summary>
    Public Shared Sub RecordError(ByVal corridorState As CorridorState, ByVal corridorError As CorridorError, _
                                  ByVal message As String, ByVal source As String)
        If (corridorState Is Nothing) Then
            Throw New ArgumentNullException("corridorState")
        End If

        corridorState.RecordError(corridorError, Autodesk.Civil.Runtime.CorridorErrorLevel.Error, message, source, True)
    End Sub

    ''' <summary>
    ''' Publishes the long parameter "SE AOR Unsupported" = 1 and marks it Output so the value flows
    ''' out of the subassembly. ClearSEAORUnsupportedTag writes 0 under the same name, so the two
    ''' strings must stay identical.
    ''' </summary>
    Public Shared Sub SetSEAORUnsupportedTag(ByVal corridorState As CorridorState)
        If (corridorState Is Nothing) Then
            Throw New ArgumentNullException("corridorState")
        End If

        Dim tagValue As IParam = corridorState.ParamsLong.Add("SE AOR Unsupported", 1)
        If (Not tagValue Is Nothing) Then
            tagValue.Access = ParamAccessType.Output
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of SetSEAORUnsupportedTag, writing 0 under the same parameter name.
    ''' </summary>
    Public Shared Sub ClearSEAORUnsupportedTag(ByVal corridorState As CorridorState)
        If (corridorState Is Nothing) Then
            Throw New ArgumentNullException("corridorState")
        End If

        Dim tagValue As IParam = corridorState.ParamsLong.Add("SE AOR Unsupported", 0)
        If (Not tagValue Is Nothing) Then
            tagValue.Access = ParamAccessType.Output
        End If
    End Sub

    Public Shared Sub SetSEAORCrownPointForLayout(ByVal corridorState As CorridorState, ByVal nCrownPoint As Integer)
        If (corridorState Is Nothing) Then
            Throw New ArgumentNullException("corridorState")
        End If

        ' Send out the AOR value.  MX Manager subtracts one from this value before
        ' passing it to Layout.  I think this needs to be a 1 based number to work.
        Dim sendValue As Long = nCrownPoint - 1
        Dim tagValue As IParam = corridorState.ParamsLong.Add("SE AOR Crown Point For Layout", sendValue)
        If (Not tagValue Is Nothing) Then
            tagValue.Access = ParamAccessType.Output
        End If
    End Sub

    ''' <summary>Adjusts offset values based on the current mode (Layout/Design) and any 
    ''' fixed assembly insertion points</summary>
    Public Shared Function AdjustOffset(ByVal oRwyState As CorridorState, ByVal dOffset As Double) As Double
        If (oRwyState Is Nothing) Then
            Throw New ArgumentNullException("oRwyState")
        End If

        ' In Layout mode the offset is returned unchanged. In other modes the fixed assembly
        ' offset is added only when the current alignment is an offset alignment and the assembly
        ' offset is fixed. For example, 3.6 with a fixed offset of 10 gives 13.6. "And" here does
        ' not short-circuit, so both properties are always read.
        If oRwyState.Mode = CorridorMode.Layout Then
            AdjustOffset = dOffset
        Else
            If (oRwyState.CurrentAlignmentIsOffsetAlignment And oRwyState.CurrentAssemblyOffsetIsFixed) Then
                AdjustOffset = dOffset + oRwyState.CurrentAssemblyFixedOffset
            Else
                AdjustOffset = dOffset
            End If
        End If
    End Function

    ''' <summary>Returns the Version string for the current corridor</summary>
    Public Shared Function GetVersion(ByVal corridorState As CorridorState) As String
        If (corridorState Is Nothing) Then
            Throw New ArgumentNullException("rwState")
        End If

        Dim params As ParamStringCollection = corridorState.ParamsString
        ' Any exception from the lookup, such as a missing "Version" key, is treated as the oldest
        ' version, R2005.
        Try
            Return params.Value("Version")
        Catch
            Return R2005
        End Try
    End Function
    ''' <summary>
    ''' Drops the first character of the version text and parses the rest as an integer. A version
    ''' string that is empty or not of the form "R" plus digits throws here.
    ''' </summary>
    Public Shared Function GetVersionInt(ByVal corridorState As CorridorState) As Integer
        Dim strVer As String = GetVersion(corridorState)
        strVer = strVer.Substring(1)
        GetVersionInt = Integer.Parse(strVer)
    End Function

    ''' <summary>Get the Alignment and/or station/offsets for the corridor</summary>
    Public Shared Sub GetAlignmentAndOrigin(ByVal rwState As CorridorState, ByRef oAlignmentId As ObjectId, ByRef oOrigin As Autodesk.Civil.DatabaseServices.PointInMem)
        If (rwState Is Nothing) Then
            Throw New ArgumentNullException("rwState")
        End If

        ' A Nothing origin is replaced with a new PointInMem. oOrigin is ByRef, so the caller
        ' receives that new instance.
        If oOrigin Is Nothing Then
            oOrigin = New Autodesk.Civil.DatabaseServices.PointInMem
        End If

        ' In Layout mode the origin is set to zero station, offset and elevation, and oAlignmentId
        ' is not assigned, so it keeps whatever value the caller passed in.
        If rwState.Mode = CorridorMode.Layout Then
            oOrigin.Station = 0.0
            oOrigin.Offset = 0.0
            oOrigin.Elevation = 0.0
        Else
            ' The rule matches AdjustOffset and GetSlope: the baseline is used only when the
            ' current alignment is an offset alignment and the assembly offset is fixed. The fixed
            ' offset and elevation are then added to the current ones. For example, a current
            ' offset of 5 with a fixed offset of 12 gives 17.
            Dim bFixed As Boolean = (rwState.CurrentAlignmentIsOffsetAlignment And rwState.CurrentAssemblyOffsetIsFixed)
            oOrigin.Station = rwState.CurrentStation
            If bFixed Then
                oAlignmentId = rwState.CurrentBaselineId
                oOrigin.Offset = rwState.CurrentOffset + rwState.CurrentAssemblyFixedOffset
                oOrigin.Elevation = rwState.CurrentElevation + rwState.CurrentAssemblyFixedElevation
            Else
                oAlignmentId = rwState.CurrentAlignmentId
                oOrigin.Offset = rwState.CurrentOffset
                oOrigin.Elevation = rwState.CurrentElevation
            End If
        End If
    End Sub
    ''' <summary>
    ''' Converts station and offset on the alignment to plan coordinates with PointLocation, then
    ''' samples the surface elevation at that point. Both objects are opened through
    ''' TransactionManager.GetObject without starting a transaction, so the caller must already have
    ''' one open.
    ''' </summary>
    Public Shared Sub CalcElevationOnSurface(ByVal surfaceId As ObjectId, _
                                             ByVal alignmentId As ObjectId, _
                                             ByVal stationOnAlignment As Double, _
                                             ByVal offsetToAlignment As Double, _
                                             ByRef elevationOnSurface As Double)

        Dim thisSurface As Autodesk.Civil.DatabaseServices.Surface

        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim thisTrans As TransactionManager = db.TransactionManager
        thisSurface = thisTrans.GetObject(surfaceId, OpenMode.ForRead, False, False)

        Dim thisAlignment As Alignment
        thisAlignment = thisTrans.GetObject(alignmentId, OpenMode.ForRead, False, False)

        Dim northEast As Double
        Dim easting As Double
        thisAlignment.PointLocation(stationOnAlignment, offsetToAlignment, northEast, easting)
        'Compute elevation on Surface at the coordinates N-E
        elevationOnSurface = thisSurface.FindElevationAtXY(northEast, easting)

    End Sub
    ''' <summary>
    ''' Maps the integer side codes to AlignmentSide. Left (1) and Right (0) map directly, and every
    ''' other value becomes Both.
    ''' </summary>
    Public Shared Function GetSide(ByVal vSide As Integer) As AlignmentSide
        If vSide = Left Then
            Return Autodesk.Civil.DatabaseServices.AlignmentSide.Left
        ElseIf vSide = Right Then
            Return Autodesk.Civil.DatabaseServices.AlignmentSide.Right
        Else
            Return Autodesk.Civil.DatabaseServices.AlignmentSide.Both
        End If
    End Function
    ''' <summary>
    ''' Adds the codes from row i of a two-dimensional code table to the link at linkIndex. Columns
    ''' are read left to right until the first empty string or the last column. For example, row
    ''' {"Top","Pave","","X"} adds "Top" and "Pave" and never reaches "X". Only i is range-checked.
    ''' linkIndex goes straight to the collection indexer.
    ''' </summary>
    Public Shared Sub AddCodeToLink(ByVal i As Integer, ByVal iLinks As LinkCollection, ByVal linkIndex As Long, ByVal strArrCode As String(,))
        If (iLinks Is Nothing) Then
            Throw New ArgumentNullException("iLinks")
        End If
        If i < 0 Or i > UBound(strArrCode, 1) Then
            Throw New ArgumentOutOfRangeException("i")
        End If

        Dim c As Integer = 0
        Do While c <= UBound(strArrCode, 2)
            If (strArrCode(i, c) <> "") Then
                iLinks.Item(linkIndex).Codes.TryAdd(strArrCode(i, c))
            Else
                Exit Do
            End If
            c = c + 1
        Loop
    End Sub
    ''' <summary>
    ''' Same row walk as AddCodeToLink, applied to the point at pointIndex: codes are added up to
    ''' the first empty column.
    ''' </summary>
    Public Shared Sub AddCodeToPoint(ByVal i As Integer, ByVal iPoints As PointCollection, ByVal pointIndex As Long, ByVal strArrCode As String(,))
        If (iPoints Is Nothing) Then
            Throw New ArgumentNullException("iPoints")
        End If
        If i < 0 Or i > UBound(strArrCode, 1) Then
            Throw New ArgumentOutOfRangeException("i")
        End If

        Dim c As Integer = 0
        Do While c <= UBound(strArrCode, 2)
            If (strArrCode(i, c) <> "") Then
                iPoints.Item(pointIndex).Codes.TryAdd(strArrCode(i, c))
            Else
                Exit Do
            End If
            c = c + 1
        Loop
    End Sub
    ''' <summary>
    ''' Reads the drawing-unit setting of the active Civil 3D document each time it is called. Any
    ''' unit other than feet returns False.
    ''' </summary>
    Public Shared Function IsProjectUnitsFeet() As Boolean
        Dim currentDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        Dim unitZoneSettings As Autodesk.Civil.Settings.SettingsUnitZone = currentDoc.Settings.DrawingSettings.UnitZoneSettings
        If (unitZoneSettings.DrawingUnits = Autodesk.Civil.Settings.DrawingUnitType.Feet) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <returns>12 if project units is feet, else 1000</returns>
    Public Shared Function GetProjectUnitsDivisor() As Double
        ' The unit setting is read on every call, not cached, so a change to the drawing units
        ' takes effect immediately.
        If (IsProjectUnitsFeet() = True) Then
            Return 12
        End If

        Return 1000
    End Function

    ''' <summary>
    ''' A numeric string is a percent and is divided by 100, so "-2" gives -0.02. Otherwise the text
    ''' is a code, "SI", "SO", "LI" or "LO" in any case, for inside or outside shoulder or lane. It
    ''' is read from the left or right superelevation of the alignment at the current station,
    ''' depending on blnInsertLeft. The Shoulder and Subbase branches read the same segment types.
    ''' An unrecognized code, or a shoulder/subbase value that matches neither branch, returns 0.0.
    ''' </summary>
    Public Shared Function GetSlope(ByVal strShoulderSlope As String, ByVal corridorState As CorridorState, ByVal shoulderSubbaseType As ShoulderSubbaseType, ByVal blnInsertLeft As Boolean) As Double
        If (corridorState Is Nothing) Then
            Throw New ArgumentNullException("rwState")
        End If

        Dim slope As Double

        If (IsNumeric(strShoulderSlope)) Then
            slope = (Val(strShoulderSlope) / 100)
        Else
            Dim alignmentId As ObjectId
            Dim corridorState_CurrentAlignmentIsOffsetAlignment As Boolean
            corridorState_CurrentAlignmentIsOffsetAlignment = (corridorState.CurrentAlignmentIsOffsetAlignment And corridorState.CurrentAssemblyOffsetIsFixed)
            If (corridorState_CurrentAlignmentIsOffsetAlignment) Then
                alignmentId = corridorState.CurrentBaselineId
            Else
                alignmentId = corridorState.CurrentAlignmentId
            End If

            ' The alignment is opened through TransactionManager.GetObject without starting a
            ' transaction, so a caller's transaction must already be running.
            Dim oAlignment As Alignment = CType(HostApplicationServices.WorkingDatabase.TransactionManager.GetObject(alignmentId, OpenMode.ForRead, False), Alignment)

            Dim strShoulderSlope_UpperCase As String
            strShoulderSlope_UpperCase = UCase(strShoulderSlope)

            If (shoulderSubbaseType = FDOTSAUtilities.ShoulderSubbaseType.Shoulder) Then
                If (blnInsertLeft = True) Then
                    Select Case strShoulderSlope_UpperCase
                        Case ("SI")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.LeftInShoulderCrossSlope, True)
                        Case ("SO")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope, True)
                        Case ("LI")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.LeftInLaneCrossSlope, True)
                        Case ("LO")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.LeftOutLaneCrossSlope, True)
                    End Select
                Else
                    Select Case strShoulderSlope_UpperCase
                        Case ("SI")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.RightInShoulderCrossSlope, True)
                        Case ("SO")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.RightOutShoulderCrossSlope, True)
                        Case ("LI")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.RightInLaneCrossSlope, True)
                        Case ("LO")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.RightOutLaneCrossSlope, True)
                    End Select
                End If
            ElseIf (shoulderSubbaseType = FDOTSAUtilities.ShoulderSubbaseType.Subbase) Then
                If (blnInsertLeft = True) Then
                    Select Case strShoulderSlope_UpperCase
                        Case ("SI")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.LeftInShoulderCrossSlope, True)
                        Case ("SO")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope, True)
                        Case ("LI")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.LeftInLaneCrossSlope, True)
                        Case ("LO")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.LeftOutLaneCrossSlope, True)
                    End Select
                Else
                    Select Case strShoulderSlope_UpperCase
                        Case ("SI")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.RightInShoulderCrossSlope, True)
                        Case ("SO")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.RightOutShoulderCrossSlope, True)
                        Case ("LI")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.RightInLaneCrossSlope, True)
                        Case ("LO")
                            slope = oAlignment.GetCrossSlopeAtStation(corridorState.CurrentStation, Autodesk.Civil.SuperelevationCrossSegmentType.RightOutLaneCrossSlope, True)
                    End Select
                End If
            End If
        End If
        Return slope

    End Function
    ''' <summary>
    ''' Adds points from 1-based arrays. Indices 1 to size are read, so each array needs at least
    ''' size + 1 elements, and slot 0 of pointArray is never written. Only pointArray and points are
    ''' checked for Nothing.
    ''' </summary>
    Public Shared Sub AddPoints(ByVal size As Integer, ByVal points As PointCollection, ByVal pointArray() As Autodesk.Civil.DatabaseServices.Point, ByVal dXArray() As Double, ByVal dYArray() As Double, ByVal sCodeArray() As String)
        If pointArray Is Nothing Then
            Throw New ArgumentNullException("pointArray")
        End If
        If points Is Nothing Then
            Throw New ArgumentNullException("points")
        End If

        Dim c As Integer
        For c = 1 To size
            pointArray(c) = points.Add(dXArray(c), dYArray(c), sCodeArray(c))
        Next
    End Sub

    ''' <summary>
    ''' The name is upper-cased before the lookup, so callers may pass any case. When the corridor
    ''' has no point-parameter collection, the result is Nothing.
    ''' </summary>
    Public Shared Function GetMarkedPoint(ByVal strMarkedPointName As String, ByVal corridorState As CorridorState) As ParamPoint
        If (corridorState Is Nothing) Then
            Throw New ArgumentNullException("corridorState")
        End If

        Dim params As ParamPointCollection = corridorState.ParamsPoint
        Dim dpMarkedPoint As ParamPoint = Nothing
        If Not params Is Nothing Then
            dpMarkedPoint = params.Item(UCase(strMarkedPointName))
        End If

        Return dpMarkedPoint
    End Function

    ''' <summary>
    ''' Convenience overload that measures to the alignment from both sides.
    ''' </summary>
    Public Shared Function CalcAlignmentOffsetToThisAlignment(ByVal thisAlignmentId As ObjectId, _
                                                               ByVal stationOnThisAlignment As Double, _
                                                               ByRef offsetTarget As WidthOffsetTarget, _
                                                               ByRef offsetToThisAlignment As Double, _
                                                               ByRef xOnTarget As Double, _
                                                               ByRef yOnTarget As Double) As Boolean

        Return CalcAlignmentOffsetToThisAlignment(thisAlignmentId, stationOnThisAlignment, offsetTarget, _
                                        AlignmentSide.Both, offsetToThisAlignment, xOnTarget, yOnTarget)
    End Function
    ''' <summary>
    ''' Opens the alignment through TransactionManager.GetObject, so a caller's transaction must be
    ''' active. Any exception returns False, and the ByRef outputs may then be unset or partly set.
    ''' </summary>
    Public Shared Function CalcAlignmentOffsetToThisAlignment(ByVal thisAlignmentId As ObjectId, _
                                                           ByVal stationOnThisAlignment As Double, _
                                                           ByRef offsetTarget As WidthOffsetTarget, _
                                                           ByVal enumSide As AlignmentSide, _
                                                           ByRef offsetToThisAlignment As Double, _
                                                           ByRef xOnTarget As Double, _
                                                           ByRef yOnTarget As Double) As Boolean

        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim thisTrans As TransactionManager = db.TransactionManager
        Dim thisAlignment As Autodesk.Civil.DatabaseServices.Alignment
        Try
            thisAlignment = thisTrans.GetObject(thisAlignmentId, OpenMode.ForRead, False)
            offsetToThisAlignment = offsetTarget.GetDistanceToAlignment(thisAlignmentId, stationOnThisAlignment, enumSide, xOnTarget, yOnTarget)
            CalcAlignmentOffsetToThisAlignment = True
        Catch
            CalcAlignmentOffsetToThisAlignment = False
        End Try
    End Function
    ''' <summary>
    ''' Each input is turned into a segment that starts at its point and runs Distance horizontally,
    ''' with direction set by the sign of vFlip, while rising Distance times its slope. The infinite
    ''' lines are intersected, and the hit is kept only if it lies within both segments' bounding
    ''' boxes. Example with vFlip 1: point (0,0) slope 0.5 and point (0,4) slope 0.1 meet at (10,5),
    ''' which is accepted with Distance 20. With Distance 8 the first segment ends at x = 8, so the
    ''' hit is rejected.
    ''' </summary>
    Public Shared Function GetIntersectionOf_Point1Slope1_Point2Slope2(ByVal Point1X As Double, ByVal Point1Y As Double, ByVal Slope1 As Double, ByVal vFlip As Double, ByVal Point2X As Double, ByVal Point2Y As Double, ByVal Slope2 As Double, ByVal Distance As Double) As Autodesk.AutoCAD.Geometry.Point2d
        'x1,y1 slope,dist
        Dim p1 As New Autodesk.AutoCAD.Geometry.Point2d(Point1X, Point1Y)
        Dim p2 As New Autodesk.AutoCAD.Geometry.Point2d(Point1X + (vFlip * Distance), Point1Y + Distance * Slope1)
        'x1,y1 slope,dist
        Dim p3 As New Autodesk.AutoCAD.Geometry.Point2d(Point2X, Point2Y)
        Dim p4 As New Autodesk.AutoCAD.Geometry.Point2d(Point2X + (vFlip * Distance), Point2Y + Distance * Slope2)

        Dim l1 As New Autodesk.AutoCAD.Geometry.Line2d(p1, p2)
        Dim l2 As New Autodesk.AutoCAD.Geometry.Line2d(p3, p4)

        Dim aIntersects As Autodesk.AutoCAD.Geometry.Point2d()
        aIntersects = l1.IntersectWith(l2)

        Dim maxX1 As Double, maxY1 As Double, maxX2 As Double, maxY2 As Double
        Dim minX1 As Double, minY1 As Double, minX2 As Double, minY2 As Double
        'Check Distance Point1 and p2 to validate the intersection
        maxX1 = System.Math.Max(p1.X, p2.X)
        maxY1 = System.Math.Max(p1.Y, p2.Y)
        maxX2 = System.Math.Max(p3.X, p4.X)
        maxY2 = System.Math.Max(p3.Y, p4.Y)
        minX1 = System.Math.Min(p1.X, p2.X)
        minY1 = System.Math.Min(p1.Y, p2.Y)
        minX2 = System.Math.Min(p3.X, p4.X)
        minY2 = System.Math.Min(p3.Y, p4.Y)


        ' Line2d.IntersectWith returns Nothing when the lines do not meet, for example when the
        ' slopes are equal. Both that case and a rejected hit return a default Point2d, (0,0),
        ' which callers cannot tell apart from a real hit at the origin. The overload below adds a
        ' Found flag for that reason.
        If Not aIntersects Is Nothing Then
            'check further if Intersection Point is found in the two lines
            If aIntersects(0).X >= minX1 And aIntersects(0).X <= maxX1 And aIntersects(0).Y >= minY1 And aIntersects(0).Y <= maxY1 And _
            aIntersects(0).X >= minX2 And aIntersects(0).X <= maxX2 And aIntersects(0).Y >= minY2 And aIntersects(0).Y <= maxY2 Then
                GetIntersectionOf_Point1Slope1_Point2Slope2 = aIntersects(0)
            Else
                GetIntersectionOf_Point1Slope1_Point2Slope2 = New Autodesk.AutoCAD.Geometry.Point2d
            End If
        Else
            GetIntersectionOf_Point1Slope1_Point2Slope2 = New Autodesk.AutoCAD.Geometry.Point2d
        End If
    End Function
    ''' <summary>
    ''' Like the overload above, but each segment has its own horizontal direction. Found reports
    ''' whether the hit lies within both segments. Example: (0,0) slope 0.02 with Flip1 1 and (10,0)
    ''' slope 0.02 with Flip2 -1 run toward each other and meet at (5, 0.1). With Distance 20 that
    ''' point is inside both ranges, so Found is True.
    ''' </summary>
    Public Shared Function GetIntersectionOf_Point1Slope1_Point2Slope2(ByVal Point1X As Double, ByVal Point1Y As Double, ByVal Slope1 As Double, ByVal Flip1 As Double, ByVal Point2X As Double, ByVal Point2Y As Double, ByVal Slope2 As Double, ByVal Flip2 As Double, ByVal Distance As Double, ByRef Found As Boolean) As Autodesk.AutoCAD.Geometry.Point2d
        'x1,y1 slope,dist 
        Dim p1 As New Autodesk.AutoCAD.Geometry.Point2d(Point1X, Point1Y)
        Dim p2 As New Autodesk.AutoCAD.Geometry.Point2d(Point1X + (Flip1 * Distance), Point1Y + Distance * Slope1)
        'x1,y1 slope,dist

        Dim p3 As New Autodesk.AutoCAD.Geometry.Point2d(Point2X, Point2Y)
        Dim p4 As New Autodesk.AutoCAD.Geometry.Point2d(Point2X + (Flip2 * Distance), Point2Y + Distance * Slope2)

        Dim l1 As New Autodesk.AutoCAD.Geometry.Line2d(p1, p2)
        Dim l2 As New Autodesk.AutoCAD.Geometry.Line2d(p3, p4)

        Dim aIntersects As Autodesk.AutoCAD.Geometry.Point2d()
        aIntersects = l1.IntersectWith(l2)

        Dim maxX1 As Double, maxY1 As Double, maxX2 As Double, maxY2 As Double
        Dim minX1 As Double, minY1 As Double, minX2 As Double, minY2 As Double
        'Check Distance Point1 and p2 to validate the intersection
        maxX1 = System.Math.Max(p1.X, p2.X)
        maxY1 = System.Math.Max(p1.Y, p2.Y)
        maxX2 = System.Math.Max(p3.X, p4.X)
        maxY2 = System.Math.Max(p3.Y, p4.Y)
        minX1 = System.Math.Min(p1.X, p2.X)
        minY1 = System.Math.Min(p1.Y, p2.Y)
        minX2 = System.Math.Min(p3.X, p4.X)
        minY2 = System.Math.Min(p3.Y, p4.Y)


        If Not aIntersects Is Nothing Then
            'check further if Intersection Point is found in the two lines
            If aIntersects(0).X >= minX1 And aIntersects(0).X <= maxX1 And aIntersects(0).Y >= minY1 And aIntersects(0).Y <= maxY1 And _
            aIntersects(0).X >= minX2 And aIntersects(0).X <= maxX2 And aIntersects(0).Y >= minY2 And aIntersects(0).Y <= maxY2 Then
                Found = True
                GetIntersectionOf_Point1Slope1_Point2Slope2 = aIntersects(0)
            Else
                Found = False
                GetIntersectionOf_Point1Slope1_Point2Slope2 = New Autodesk.AutoCAD.Geometry.Point2d
            End If
        Else
            Found = False
            GetIntersectionOf_Point1Slope1_Point2Slope2 = New Autodesk.AutoCAD.Geometry.Point2d
        End If
    End Function
    ''' <summary>
    ''' Shoelace formula over the first point of each link, using offset as x and elevation as y.
    ''' This assumes the links are stored in boundary order. Abs makes the winding direction
    ''' irrelevant. For example, a square through (0,0), (2,0), (2,2) and (0,2) sums to 8, giving
    ''' area 4. An AutoCAD runtime exception returns -1.0. A shape with no links returns 0.
    ''' </summary>
    Public Shared Function ShapeArea(ByVal shp As Autodesk.Civil.DatabaseServices.Shape) As Double
        ' Return the area of the shape.
        Try
            ' Shapes are general 2D polygons so only offset and elevation are of interest.
            Dim sum As Double = 0.0
            Dim nPts As Integer = shp.Links.Count
            ' VB array bounds are inclusive, so this allocates nPts + 1 rows. The extra row holds
            ' a copy of the first vertex to close the polygon.
            Dim points(nPts, 1) As Double
            Dim np As Integer = 0
            For Each lnk As Link In shp.Links
                points(np, 0) = lnk.Points(0).Offset
                points(np, 1) = lnk.Points(0).Elevation
                np = np + 1
            Next
            points(np, 0) = points(0, 0)
            points(np, 1) = points(0, 1)
            For np = 0 To nPts - 1
                sum = sum + (points(np, 0) * points(np + 1, 1) - points(np, 1) * points(np + 1, 0))
            Next np
            ShapeArea = System.Math.Abs(sum) * 0.5
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ShapeArea = -1.0
        End Try
    End Function
    ''' <summary>
    ''' Straight distance between the first two points of the link in offset-elevation space. dZ is
    ''' never assigned, so Z is 0 on both points. For example, (0,0) to (3,4) gives 5. An AutoCAD
    ''' runtime exception returns 0.0.
    ''' </summary>
    Public Shared Function LinkLength(ByVal lnk As Link) As Double
        Dim dOffset As Double
        Dim dElevation As Double
        Dim dZ As Double
        Try
            dOffset = lnk.Points(0).Offset
            dElevation = lnk.Points(0).Elevation
            Dim pt1 As New Point3d(dOffset, dElevation, dZ)
            dOffset = lnk.Points(1).Offset
            dElevation = lnk.Points(1).Elevation
            Dim pt2 As New Point3d(dOffset, dElevation, dZ)
            Dim ShapeDistance As Double = distanceBetweenPoints(pt1, pt2)
            Return ShapeDistance
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            LinkLength = 0.0
        End Try

    End Function
    ''' <summary>
    ''' Rise over run between the link's first two points. For Left the sign is flipped, so the
    ''' slope is measured outward on both sides. For example, a left link from (-3, 0) to (-6,
    ''' -0.06) gives 0.02 before the flip and -0.02 after.
    ''' </summary>
    Public Shared Function LinkSlope(ByVal lnk As Link, ByVal side As Integer) As Double
        Dim dX1 As Double = lnk.Points(0).Offset
        Dim dY1 As Double = lnk.Points(0).Elevation

        Dim dX2 As Double = lnk.Points(1).Offset
        Dim dY2 As Double = lnk.Points(1).Elevation

        ' Double division does not throw. A zero run gives positive or negative infinity, or NaN
        ' when both differences are zero. The NaN case is returned without the sign flip.
        Dim x As Double = (dY2 - dY1) / (dX2 - dX1)

        If Not (dY2 - dY1 = 0.0 AndAlso dX2 - dX1 = 0.0) Then
            If side = Left Then
                x *= -1.0
            End If
        End If

        Return x
    End Function

    ''' <summary>
    ''' Removes shapes, then links, then points, each collection from its last index down so that
    ''' removing an item does not shift the ones still to visit. Shapes are made of links and links
    ''' of points, as ShapeArea and LinkLength read them, so dependents go before what they use.
    ''' Each collection has its own Try, so a failure in one still lets the others be cleared. The
    ''' result is False if any of them failed.
    ''' </summary>
    Public Shared Function RemovePointsLinksShapes(ByRef corridorPoints As PointCollection, ByVal corridorLinks As LinkCollection, ByVal corridorShapes As ShapeCollection) As Boolean
        ' Remove all shapes, links and points
        Dim success As Boolean = (True)
        Try
            Dim i As Integer
            For i = corridorShapes.Count - 1 To 0 Step -1
                If Not corridorShapes.Item(i) Is Nothing Then
                    corridorShapes.Remove(i)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            success = (False)
        End Try

        Try
            Dim i As Integer
            For i = corridorLinks.Count - 1 To 0 Step -1
                If Not corridorLinks.Item(i) Is Nothing Then
                    corridorLinks.Remove(i)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            success = (False)
        End Try

        Try
            Dim i As Integer
            For i = corridorPoints.Count - 1 To 0 Step -1
                If Not corridorPoints.Item(i) Is Nothing Then
                    corridorPoints.Remove(i)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            success = (False)
        End Try

        Return success

    End Function
    ''' <summary>
    ''' Multiplies by PI/180. For example, 180 gives PI and 90 gives about 1.5708.
    ''' </summary>
    Public Shared Function DegreesToRadians(ByVal degreesIn As Double) As Double
        ' Technically, this should be rounded. Otherwise, things like 360 degrees
        ' are not converted to 2PI, but something very close.

        Return degreesIn * PI / 180.0
    End Function

    ''' <summary>
    ''' Multiplies by 180/PI. For example, PI gives 180 and PI/2 gives 90.
    ''' </summary>
    Public Shared Function RadiansToDegress(ByVal radiansIn As Double) As Double
        ' Technically, this should probably be rounded. Otherwise, things like 360 degrees
        ' do not convert to 0 degrees.
        Return radiansIn * 180.0 / PI
    End Function

End Class
