Imports System.IO
Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' SylaNex's commands typed into acad.exe's dispatch, its corridor menu item as the host shows it, the scales file
''' reader and the coordinate picker's OK/Cancel rules.
''' </summary>
Public Class SylaNexTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh GUID in the folder name keeps the drawings and XML files of separate test instances
    ''' apart. Dispose deletes the folder.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "sylanex136-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Holds the answers to the session's prompts in order. The reader lambda returns Nothing once
    ''' the queue is empty.
    ''' </summary>
    Private ReadOnly input As New Queue(Of String)
    ''' <summary>
    ''' Collects everything the session writes, so tests can check command output.
    ''' </summary>
    Private ReadOnly output As New StringWriter()
    Private ReadOnly session As AcadSession

    ''' <summary>
    ''' Each test instance loads the plug-in assembly from the test binaries folder, then creates a
    ''' new drawing in its own folder. Every test therefore starts with the plug-in's commands and
    ''' menus registered against a fresh document.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        session = New AcadSession(Function() If(input.Count > 0, input.Dequeue(), Nothing), output)
        session.Execute("NETLOAD " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SylaNex.dll"))
        session.Execute("NEW " & Path.Combine(dir, "a.dwg"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the context menus added by the load lets the next test's Single lookup find
        ' exactly one corridor entry. Closing the open forms leaves no dialog behind for later
        ' tests.
        Autodesk.AutoCAD.ApplicationServices.Application.ObjectContextMenus.Clear()
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' Reads the active drawing's coordinate system code, the value the SetFL commands change.
    ''' </summary>
    Private Shared ReadOnly Property Code As String
        Get
            Return CivilApplication.ActiveDocument.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode
        End Get
    End Property

    <Fact>
    Public Sub SylaNexVersion_WritesThePlugInsVersion()
        session.Execute("SylaNexVersion")
        Assert.Null(session.LastError)
        Assert.Contains("SylaNex Version: " & GetType(Global.SylaNex.SylaNex.SylaNex).Assembly.GetName().Version.ToString(), output.ToString())
    End Sub

    <Theory>
    <InlineData("SetFL-2011-East", "NSRS11.FL-EF")>
    <InlineData("SetFL-2011-West", "NSRS11.FL-WF")>
    <InlineData("SetFL-2011-North", "NSRS11.FL-NF")>
    Public Sub SetFL2011_OnYes_SetsTheZone(command As String, expected As String)
        Using driver As New ModalDriver()
            ' Answering Yes to every message box lets the command go on to set the zone after its
            ' warning.
            driver.OnMessageBox(Function(t) DialogResult.Yes)
            session.Execute(command)
            Assert.Contains(driver.Messages, Function(m) m.Contains("not recommended"))
        End Using
        Assert.Equal(expected, Code)
    End Sub

    <Fact>
    Public Sub SetFL2011_OnNo_LeavesTheZone()
        ' Starts from a known code, so the test can show that answering No leaves it unchanged.
        CivilApplication.ActiveDocument.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode = "FL83-EF"
        Using driver As New ModalDriver()
            driver.OnMessageBox(Function(t) DialogResult.No)
            session.Execute("SetFL-2011-West")
        End Using
        Assert.Equal("FL83-EF", Code)
    End Sub

    <Theory>
    <InlineData("SetFL-2011-EastNP", "NSRS11.FL-EF")>
    <InlineData("SetFL-2011-WestNP", "NSRS11.FL-WF")>
    <InlineData("SetFL-2011-NorthNP", "NSRS11.FL-NF")>
    Public Sub SetFL2011NP_SetsTheZoneWithoutAsking(command As String, expected As String)
        ' The driver records any message box that appears. The NP variants must show none.
        Using driver As New ModalDriver()
            session.Execute(command)
            Assert.Empty(driver.Messages)
        End Using
        Assert.Null(session.LastError)
        Assert.Equal(expected, Code)
    End Sub

    <Fact>
    Public Sub MarkCorridorForRebuild_LeavesTheRegionAndMarksTheCorridorOutOfDate()
        Dim db As Database = session.ActiveDocument.Database
        Dim corridorId As ObjectId
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
            ' After the command runs, the test checks that this Regions string and the first
            ' region's start station come back unchanged.
            corridorId = ms.AppendEntity(New Corridor With {.Name = "C1", .Regions = "100:500,500:900;0:300"})
            tr.Commit()
        End Using

        Dim entry = Autodesk.AutoCAD.ApplicationServices.Application.ObjectContextMenus.Single(
            Function(m) m.rxClass = Autodesk.AutoCAD.Runtime.RXClass.GetClass(GetType(Corridor)))
        Dim item = entry.menu.MenuItems.Single()
        Assert.Equal("Mark Corridor for Rebuild", item.Text)
        ' These are the prompt answers: first the corridor's handle as the selection, then an
        ' empty reply that finishes the selection.
        input.Enqueue(corridorId.Handle.ToString())
        input.Enqueue("")
        item.PerformClick()

        Dim corridor = CType(corridorId.GetObject(OpenMode.ForRead), Corridor)
        Assert.True(corridor.IsOutOfDate)
        Assert.Equal(100.0, corridor.Baselines(0).BaselineRegions(0).StartStation)
        Assert.Equal("100:500,500:900;0:300", corridor.Regions)
    End Sub

    <Fact>
    Public Sub MarkCorridorForRebuild_PassesOverObjectsThatAreNotCorridors()
        Dim db As Database = session.ActiveDocument.Database
        Dim lineId, corridorId As ObjectId
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
            lineId = ms.AppendEntity(New Line(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), New Autodesk.AutoCAD.Geometry.Point3d(1, 0, 0)))
            corridorId = ms.AppendEntity(New Corridor With {.Name = "C1", .Regions = "100:500"})
            tr.Commit()
        End Using

        Dim entry = Autodesk.AutoCAD.ApplicationServices.Application.ObjectContextMenus.Single(
            Function(m) m.rxClass = Autodesk.AutoCAD.Runtime.RXClass.GetClass(GetType(Corridor)))
        ' A line is selected first. The command must pass over it without error and still mark the
        ' corridor selected after it.
        input.Enqueue(lineId.Handle.ToString())
        input.Enqueue(corridorId.Handle.ToString())
        input.Enqueue("")
        entry.menu.MenuItems.Single().PerformClick()

        Assert.True(CType(corridorId.GetObject(OpenMode.ForRead), Corridor).IsOutOfDate)
    End Sub

    <Fact>
    Public Sub Terminate_RemovesTheCorridorMenu()
        ' A new instance's Terminate must remove the menu that setup's load registered, leaving
        ' the collection empty.
        Dim app As New Global.SylaNex.SylaNex.SylaNex()
        app.Terminate()
        Assert.Empty(Autodesk.AutoCAD.ApplicationServices.Application.ObjectContextMenus)
    End Sub

    <Fact>
    Public Sub PELTELINScalesRead_ReadsRoadwayAndStructuresScales()
        Dim file As String = Path.Combine(dir, "PELTELINScales.xml")
        ' The file holds two roadway scales and one structures scale. The doubled quotes put inch
        ' marks into the scale names.
        System.IO.File.WriteAllText(file,
            "<PELTELINScales><RoadwayScales><Scale><Scalename>1"" = 20'</Scalename><PaperUnits>1</PaperUnits><DrawingUnits>20</DrawingUnits></Scale>" &
            "<Scale><Scalename>1"" = 40'</Scalename><PaperUnits>1</PaperUnits><DrawingUnits>40</DrawingUnits></Scale></RoadwayScales>" &
            "<StructuresScales><Scale><Scalename>1/4"" = 1'-0""</Scalename><PaperUnits>0.25</PaperUnits><DrawingUnits>12</DrawingUnits></Scale></StructuresScales></PELTELINScales>")

        Dim scales As PELTELINScales = PELTELINScales.Read(file)

        Assert.Equal({"1"" = 20'", "1"" = 40'"}, scales.rdwyScales.scl.Select(Function(s) s.Scalename).ToArray())
        ' DrawingUnits comes back as the text "12", not as a number.
        Assert.Equal("12", scales.strScales.scl.Single().DrawingUnits)
    End Sub

    <Fact>
    Public Sub PELTELINScalesRead_ReportsAMissingOrBrokenFileAndReturnsNothing()
        Dim broken As String = Path.Combine(dir, "broken.xml")
        ' The file is cut off mid-element so it cannot be parsed. The test uses it alongside a
        ' path that does not exist.
        File.WriteAllText(broken, "<PELTELINScales><RoadwayScales>")
        Using driver As New ModalDriver()
            Assert.Null(PELTELINScales.Read(Path.Combine(dir, "none.xml")))
            Assert.Null(PELTELINScales.Read(broken))
            ' Each failure shows one message box, and Read returns Nothing instead of throwing.
            Assert.Equal(2, driver.Messages.Count)
            Assert.All(driver.Messages, Sub(m) Assert.Contains("Error in PELTELINScales Read routine", m))
        End Using
    End Sub

    ''' <summary>
    ''' Searches the form's controls, including nested children, by name. Single throws if the name
    ''' is missing or appears more than once.
    ''' </summary>
    Private Shared Function C(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub CoordinatePicker_OkNeedsADistrictAndAnExistingFolder_CancelAlwaysCloses()
        ' The form is shown modeless so the test can set its controls and click its buttons
        ' directly. The driver captures the message boxes raised by validation.
        Using form As New frmCoordinatePicker(), driver As New ModalDriver()
            form.Show()
            ' Index 0 counts as no district chosen, so OK is rejected even though the folder
            ' exists.
            C(Of ComboBox)(form, "cboxDistrict").SelectedIndex = 0
            C(Of TextBox)(form, "txtTemplateFolder").Text = dir
            C(Of Button)(form, "btnOK").PerformClick()
            Assert.False(form.validInput)

            ' A real district with a folder that does not exist is still rejected, this time with
            ' the folder message.
            C(Of ComboBox)(form, "cboxDistrict").SelectedIndex = 3
            C(Of TextBox)(form, "txtTemplateFolder").Text = Path.Combine(dir, "missing")
            C(Of Button)(form, "btnOK").PerformClick()
            Assert.False(form.validInput)

            C(Of TextBox)(form, "txtTemplateFolder").Text = dir
            C(Of Button)(form, "btnOK").PerformClick()
            Assert.True(form.validInput)
            ' Exactly two messages are expected, one for each rejected OK, in the order the
            ' rejections happened.
            Assert.Equal({"Please select appropriate district and zone", "Please select existing template folder"}, driver.Messages.ToArray())

            ' Resetting the flag makes Cancel's effect visible: Cancel sets validInput to True
            ' whatever the inputs hold.
            form.validInput = False
            C(Of Button)(form, "btnCancel").PerformClick()
            Assert.True(form.validInput)
        End Using
    End Sub
End Class
