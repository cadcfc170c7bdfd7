Imports System.IO
Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TalvoVio
Imports Xunit

''' <summary>
''' The panels' Draw buttons (WPF, which Mono lacks) hand their fields to 126's drawing classes; these tests set the
''' same fields the handlers set and run the draw on a drawing opened through acad.exe's dispatch, with the plug-in
''' netloaded.
''' </summary>
Public Class DrawingJobsTests
    Implements IDisposable

    ''' <summary>
    ''' These tests never queue anything, so any prompt the session raises reads Nothing from the
    ''' reader built in the constructor.
    ''' </summary>
    Private ReadOnly input As New Queue(Of String)
    ''' <summary>
    ''' Collects everything the session writes; the chevron test passes it as the failure message so
    ''' a failed draw shows the command output.
    ''' </summary>
    Private ReadOnly output As New StringWriter()
    Private ReadOnly session As AcadSession

    Public Sub New()
        ' xUnit builds a new instance for each test, so each one gets its own session, a freshly
        ' netloaded plug-in from the test output folder and a new empty drawing.
        session = New AcadSession(Function() If(input.Count > 0, input.Dequeue(), Nothing), output)
        session.Execute("netload " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PavementMarkingToolCore.dll"))
        session.Execute("new")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Quitting after each test keeps drawings and plug-in state from carrying into the next
        ' one.
        session.Quit()
    End Sub

    Private ReadOnly Property Db As Database
        Get
            ' Read on every access, so it always follows whichever document the session has
            ' active.
            Return session.ActiveDocument.Database
        End Get
    End Property

    ''' <summary>
    ''' Appends one line in its own committed transaction and returns it for the drawing classes to
    ''' use. When a layer name is given, the layer record is created if the table lacks it; the
    ''' line's own Layer property is not set here.
    ''' </summary>
    Private Function AddLine(x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional layer As String = Nothing) As Line
        Using tr As Transaction = Db.TransactionManager.StartTransaction()
            If layer IsNot Nothing Then
                Dim layers As LayerTable = CType(tr.GetObject(Db.LayerTableId, OpenMode.ForWrite), LayerTable)
                ' Adding a name that the table already holds would fail, so the record is only
                ' added when it is absent.
                If Not layers.Has(layer) Then
                    Dim record As New LayerTableRecord With {.Name = layer}
                    layers.Add(record)
                    tr.AddNewlyCreatedDBObject(record, True)
                End If
            End If
            Dim ms As BlockTableRecord = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Db), OpenMode.ForWrite), BlockTableRecord)
            Dim line As New Line(New Point3d(x1, y1, 0), New Point3d(x2, y2, 0))
            ms.AppendEntity(line)
            tr.AddNewlyCreatedDBObject(line, True)
            ' The commit comes before the return, so the line is in the database when the caller's
            ' draw code reads it.
            tr.Commit()
            Return line
        End Using
    End Function

    ''' <summary>A pay item as the pay-item window hands it on, as its history entry.</summary>
    Private Shared Function Marking(id As String, description As String, layer As String) As PavementMarking
        ' Only the id, description and layer are filled in; PavementMarking wraps the whole
        ' Payitem.
        Dim pi As New PayItemDataBase.Payitem()
        pi.Attributes.Id = id
        pi.Attributes.Description = description
        pi.Attributes.Layer = layer
        Return New PavementMarking(pi)
    End Function

    ''' <summary>The entities drawn since the fixture's lines, with their XData's pay item.</summary>
    Private Function DrawnWithXData(Of T As Entity)() As List(Of T)
        ' AddLine never sets XData, so the fixture lines are filtered out and only entities
        ' written by the draw call are returned.
        Dim found As New List(Of T)
        Using tr As Transaction = Db.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Db), OpenMode.ForRead), BlockTableRecord)
            For Each id As ObjectId In ms
                ' TryCast yields Nothing for entities of other types, and those are skipped along
                ' with entities that have no XData.
                Dim e = TryCast(tr.GetObject(id, OpenMode.ForRead), T)
                If e IsNot Nothing AndAlso e.XData IsNot Nothing Then found.Add(e)
            Next
        End Using
        Return found
    End Function

    Private Shared Function PayItemOf(e As Entity) As String
        ' Flattens every TypedValue to text and takes the first one starting with "PayItem=";
        ' First throws when there is none, which fails the test.
        Return e.XData.AsArray().Select(Function(v) v.Value.ToString()).First(Function(s) s.StartsWith("PayItem="))
    End Function

    <Fact>
    Public Sub DrawStripes_PutsTheInsideStripeAtTheOffset_EndingOnTheLastFullStripe()
        ' The element runs along x from 0 to 100, so the stripe's offset shows up only in y.
        Dim element As Line = AddLine(0, 0, 100, 0, "STRIPE (10-30)")
        Dim inside As PavementMarking = Marking("0711 11 125", "Painted, Skip, White", "STRIPE (10-30)")
        inside.PavementPayItem.Attributes.AlignmentName = ""
        ' What ButtonDrawStripes_Click sets: points from the text boxes' tags, no buffers, centred, not perpendicular.
        Dim stripes As New DrawPavmentMarkings(element, 6.0) With {
            .ActualStartingPoint = New Point3d(10, 0, 0), .ActualEndingPoint = New Point3d(90, 0, 0),
            .StartingPointBufferDistance = 0, .EndingPointBufferDistance = 0,
            .InsidePavementMarking = inside, .OutsidePavementMarking = Nothing, .Justification = 1,
            .Offset = 6.0, .DrawPerpendicular = False, .EndingOffset = 0}
        ' One call draws the whole run between the actual starting and ending points.
        stripes.PlaceStriping()

        ' 10 paint, 30 skip from the layer: of the 80 between the points, the last whole stripe ends at 50.
        Dim stripe As Polyline = Assert.Single(DrawnWithXData(Of Polyline)())
        Assert.Equal("STRIPE (10-30)", stripe.Layer)
        Assert.Equal("PayItem=0711 11 125", PayItemOf(stripe))
        ' Both ends move from y 0 to y 6 by the offset, and x keeps the starting point's 10.
        Assert.Equal(New Point3d(10, 6, 0), stripe.StartPoint)
        ' The stripe ends at x 60: of the 80 units between the points, only the stripe from 10 to
        ' 60 is drawn.
        Assert.Equal(New Point3d(60, 6, 0), stripe.EndPoint)
    End Sub

    <Fact>
    Public Sub DrawStripes_OnARunShorterThanOneStripe_DrawsTheRun()
        ' The run from 10 to 15 is only 5 long, half of the 10 paint length given by the layer
        ' name.
        Dim element As Line = AddLine(0, 0, 100, 0, "STRIPE (10-30)")
        Dim inside As PavementMarking = Marking("0711 11 125", "Painted, Skip, White", "STRIPE (10-30)")
        inside.PavementPayItem.Attributes.AlignmentName = ""
        Dim stripes As New DrawPavmentMarkings(element, 6.0) With {
            .ActualStartingPoint = New Point3d(10, 0, 0), .ActualEndingPoint = New Point3d(15, 0, 0),
            .StartingPointBufferDistance = 0, .EndingPointBufferDistance = 0,
            .InsidePavementMarking = inside, .OutsidePavementMarking = Nothing, .Justification = 1,
            .Offset = 6.0, .DrawPerpendicular = False, .EndingOffset = 0}
        stripes.PlaceStriping()

        Dim stripe As Polyline = Assert.Single(DrawnWithXData(Of Polyline)())
        Assert.Equal(New Point3d(10, 6, 0), stripe.StartPoint)
        ' The whole 5-unit run becomes the stripe, so there is no empty result and no stripe
        ' reaching past the ending point.
        Assert.Equal(New Point3d(15, 6, 0), stripe.EndPoint)
    End Sub

    <Fact>
    Public Sub DrawSeparation_SlashesFromTheReferencePointAtTheFixedSpacing_BetweenBeginAndEnd()
        ' Side 1 carries the SEPARATION layer; side 2 lies parallel to it, 12 above, so every
        ' slash must span y 0 to 12.
        Dim side1 As Line = AddLine(0, 0, 100, 0, "SEPARATION")
        Dim side2 As Line = AddLine(0, 12, 100, 12)
        Dim pm As PavementMarking = Marking("0711 11 170", "Painted, Solid, White", "SEPARATION")
        pm.PavementPayItem.Attributes.AlignmentName = ""
        ' What the separation panel's Draw handler sets (fixed spacing, the angle in radians).
        Dim separators As New DrawPavementMarkingSeparation With {
            .PavementMarking = pm, .XData = pm.PavementPayItem.ResultBuffer, .Side1 = side1, .Side2 = side2,
            .BeginPoint = New Point3d(20, 0, 0), .ReferencePoint = New Point3d(50, 0, 0), .EndPoint = New Point3d(80, 0, 0),
            .SlashType = DrawPavementMarkingSeparation.Type.Fixed, .DistanceBetweenPavementMarkings = 10, .Tolerance = 0,
            .SlashAngle = 45 * 0.017453292519943295}
        ' Slashes come out as Polyline2d entities with the pay item's XData, which is what the
        ' query below collects.
        separators.DrawSeparatorStripes()

        ' 45 degree slashes 10 apart square to them: 10 * sqrt(2) apart along side 1, both ways from 50.
        Dim slashes = DrawnWithXData(Of Polyline2d)().OrderBy(Function(c) c.StartPoint.X).ToList()
        ' Slashes at 45 degrees and 10 apart square to themselves sit 10 / sin 45 = 14.142 apart
        ' along side 1. From 50 that gives 21.716, 35.858, 64.142 and 78.284. The next ones would
        ' fall at 7.574 and 92.426, outside the 20 to 80 range, so exactly five are expected.
        Dim stepAlong As Double = 10 * Math.Sqrt(2)
        ' Uses the comparer with its 1e-6 tolerance, since the square root makes exact equality of
        ' doubles unreliable.
        Assert.Equal({50 - 2 * stepAlong, 50 - stepAlong, 50, 50 + stepAlong, 50 + 2 * stepAlong}, slashes.Select(Function(c) c.StartPoint.X).ToArray(), New RoundedComparer())
        For Each slash In slashes
            Assert.Equal("SEPARATION", slash.Layer)
            Assert.Equal("PayItem=0711 11 170", PayItemOf(slash))
            Assert.Equal(0, slash.StartPoint.Y, 6)
            Assert.Equal(12, slash.EndPoint.Y, 6)
            ' At 45 degrees the x run equals the 12 rise between the sides.
            Assert.Equal(12, slash.EndPoint.X - slash.StartPoint.X, 6)
        Next
    End Sub

    <Fact>
    Public Sub DrawChevrons_FillsTheGoreFromTheDivergePointToTheBreakLine_EvenlySpaced()
        ' Both sides start at the origin, the diverge point; side 2 rises 40 over 200, so it
        ' follows y = x / 5.
        Dim side1 As Line = AddLine(0, 0, 200, 0, "CHEVRON")
        Dim side2 As Line = AddLine(0, 0, 200, 40)
        Dim pm As PavementMarking = Marking("0711 11 170", "Painted, Solid, White", "CHEVRON")
        pm.PavementPayItem.Attributes.AlignmentName = ""
        ' What the diverge panel's Draw Chevrons handler sets.
        Dim chevrons As New DrawPavementMarkingChevrons With {
            .PavementMarking = pm, .XData = pm.PavementPayItem.ResultBuffer, .Side1 = side1, .Side2 = side2,
            .DivergeMergePoint = New Point3d(0, 0, 0), .BreakingLinePoint = New Point3d(150, 15, 0),
            .Type = DrawPavementMarkingChevrons.ChevronType.Diverge, .DistanceBetweenChevrons = 20, .Tolerance = 0}
        ' Chevrons come out as Polyline2d entities with XData, collected below.
        chevrons.DrawChevrons()

        ' Sorting by start x puts the chevrons in order along side 1, so neighbours can be
        ' subtracted.
        Dim drawn = DrawnWithXData(Of Polyline2d)().OrderBy(Function(c) c.StartPoint.X).ToList()
        ' More than two chevrons are needed, so that at least two gaps exist to compare.
        Assert.True(drawn.Count > 2, output.ToString())
        For Each chevron In drawn
            Assert.Equal("CHEVRON", chevron.Layer)
            Assert.Equal("PayItem=0711 11 170", PayItemOf(chevron))
            Assert.Equal(0, chevron.StartPoint.Y, 6)
            ' Each chevron's end lies on side 2, y = x / 5.
            Assert.Equal(chevron.EndPoint.X / 5, chevron.EndPoint.Y, 6)
            ' Every start must fall between the diverge point at 0 and 160.
            Assert.InRange(chevron.StartPoint.X, 0, 160)
        Next
        ' The indexed Select pairs element k + 1 of the skipped list with drawn(k), giving the
        ' distance between neighbouring starts.
        Dim gaps = drawn.Skip(1).Select(Function(c, k) c.StartPoint.X - drawn(k).StartPoint.X).ToList()
        ' Every gap must equal the first within 6 decimals, so the spacing is even along the whole
        ' gore.
        Assert.All(gaps, Sub(g) Assert.Equal(gaps(0), g, 6))
    End Sub

    <Fact>
    Public Sub AppSettings_KeepTheDialogSizeAndPayItemHistoriesAcrossSaveAndLoad()
        ' A GUID-named folder keeps this run's settings apart from any other run and from real
        ' user settings.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pmt140-" & Guid.NewGuid().ToString("N"))
        ' The old value, which may be Nothing, is kept so the Finally block can restore it.
        Dim before As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        ' Save and load both run with XDG_CONFIG_HOME pointing at the fresh folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", folder)
        Try
            Dim saved As New PavementMarkingToolCore.AppSettings With {
                .PayItemDialogWidth = 640, .PayItemDialogHeight = 480,
                .InsideStripePayItemHistory = New List(Of PavementMarking) From {Marking("0711 11 125", "Painted, Skip, White, 10/30", "STRIPE (10-30)")},
                .OutsideStripePayItemHistory = New List(Of PavementMarking),
                .SeperatorPayItemHistory = New List(Of PavementMarking),
                .ChevronPayItemHistory = New List(Of PavementMarking) From {Marking("0711 11 170", "Painted, Solid, White", "CHEVRON")}}
            ' SaveSettings reports success as True.
            Assert.True(saved.SaveSettings())

            ' A separate instance can only hold what was read back from storage, so the asserts
            ' test the round trip.
            Dim loaded As New PavementMarkingToolCore.AppSettings
            Assert.True(loaded.LoadSettings())
            Assert.Equal(640.0, loaded.PayItemDialogWidth)
            Assert.Equal(480.0, loaded.PayItemDialogHeight)
            ' The display text joins the id and the description with " - ", and the stripe length
            ' of 10 survives the save and load.
            Assert.Equal("0711 11 125 - Painted, Skip, White, 10/30", loaded.InsideStripePayItemHistory.Single().PayitemDisplay)
            Assert.Equal(10.0, loaded.InsideStripePayItemHistory.Single().StripeLength)
            Assert.Equal("CHEVRON", loaded.ChevronPayItemHistory.Single().PavementPayItem.Attributes.Layer)
            ' An empty history comes back as an empty list, not as Nothing.
            Assert.Empty(loaded.SeperatorPayItemHistory)
        Finally
            ' Restoring happens even when an assert fails, so later tests see the original
            ' variable.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", before)
            ' The folder may never have been created if saving failed, hence the existence check
            ' before the recursive delete.
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub
    ''' <summary>
    ''' Compares doubles within 1e-6, for the slash positions computed with a square root.
    ''' </summary>
    Private Class RoundedComparer
        Implements IEqualityComparer(Of Double)
        Public Overloads Function Equals(x As Double, y As Double) As Boolean Implements IEqualityComparer(Of Double).Equals
            Return Math.Abs(x - y) < 0.000001
        End Function
        Public Overloads Function GetHashCode(obj As Double) As Integer Implements IEqualityComparer(Of Double).GetHashCode
            ' A constant hash puts every value in one bucket, so any hash-based comparison falls
            ' through to the tolerant Equals.
            Return 0
        End Function
    End Class
End Class
