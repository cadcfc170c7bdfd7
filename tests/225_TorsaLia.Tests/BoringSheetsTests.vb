Imports System.IO
Imports System.Windows.Forms
Imports Bentley.Host
Imports NorteVan
Imports Ustation
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The boring-log sheets add-in loaded into ustation.exe's dispatch and its key-in "UstnBoringSheets Dialog" run on a
''' design file with the styles and levels it checks for, a cell library geotech.cel with the water and soil pattern
''' cells, and the GML project made for 094's tests; frmSPT is answered through its own handlers.
''' </summary>
Public Class BoringSheetsTests
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "torsalia-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly gmlFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "project.xml")
    Private ReadOnly addIn As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TorsaLia.dll")
    ''' <summary>
    ''' The working folder is saved because the constructor changes it for the whole process, and
    ''' Dispose puts it back.
    ''' </summary>
    Private ReadOnly startDir As String = Environment.CurrentDirectory

    Public Sub New()
        Directory.CreateDirectory(dir)
        ' The add-in attaches "geotech.cel" by its bare name, found in the working folder.
        Environment.CurrentDirectory = dir
        ' Reset clears the host before the cell library is built, and Dispose calls it again, so
        ' nothing drawn in one test is seen by the next.
        Ustation.Ustation.Reset()
        ' Each "model create" with one line defines one cell in geotech.cel: WaterElev,
        ' 24hr-WaterElev, pat-Sand and pat-Clay. "file save" writes the library before the design
        ' file is opened.
        Ustation.Ustation.Run("file new """ & Path.Combine(dir, "geotech.cel") & """",
            "model create WaterElev", "place line -0.5,0 0.5,0", "model create 24hr-WaterElev", "place line -0.5,0 0.5,0",
            "model create pat-Sand", "place line 0,0 1,1", "model create pat-Clay", "place line 0,1 1,0", "file save")
    End Sub

    ''' <summary>
    ''' Order matters: reset the host, leave the folder, then delete it. Windows will not remove a
    ''' folder that is still a process's current directory.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Ustation.Ustation.Reset()
        Environment.CurrentDirectory = startDir
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' Creates borings.dgn with Plot_Scale set (default "40"). With withResources False, the
    ''' levels, dimension style and text styles are left out so the add-in's resource check has
    ''' something to report.
    ''' </summary>
    Private Sub NewDesign(withResources As Boolean, Optional plotScale As String = "40")
        Ustation.Ustation.Run("file new """ & Path.Combine(dir, "borings.dgn") & """", "define Plot_Scale " & plotScale)
        If withResources Then
            Ustation.Ustation.Run("level create TextGeotech", "level create GeotechMisc", "level create Soilboxes_dp", "dimstyle create PELTELIN_GeoLab")
            ' the design file's text styles, as the file keeps them (height; width; underlined, in master units)
            HostRuntime.ActiveDesign.Properties("TextStyle:PELTELIN (Small)") = "0.1;0.1;0"
            HostRuntime.ActiveDesign.Properties("TextStyle:Text GeoDimensions (CB)") = "0.08;0.08;0"
        End If
        ' The add-in is loaded last, after the design and its resources exist.
        Ustation.Ustation.Run("mdl load """ & addIn & """")
    End Sub

    Private Shared Function Ctl(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Returns the action the driver runs when frmSPT shows. It fills the fields and clicks
    ''' Button1. If project is Nothing, the shared project.xml is used.
    ''' </summary>
    Private Function AnswerWithProject(rock As Boolean, soil As Boolean, Optional perSheet As String = "1", Optional project As String = Nothing) As Action(Of frmSPT)
        Return Sub(f)
                   Ctl(Of TextBox)(f, "txtFilename").Text = If(project, gmlFile)
                   Ctl(Of TextBox)(f, "txtNumBoresPerSheet").Text = perSheet
                   Ctl(Of NumericUpDown)(f, "nudScale").Value = 50
                   Ctl(Of CheckBox)(f, "cbRockResults").Checked = rock
                   Ctl(Of CheckBox)(f, "cbSoilResults").Checked = soil
                   ModalDriver.Call(f, "Button1_Click", Nothing, EventArgs.Empty)
               End Sub
    End Function

    Private Shared Function Elements(type As String) As List(Of ElementData)
        Return HostRuntime.ActiveModel.Elements.Where(Function(e) e.Type = type).ToList()
    End Function

    Private Shared Function Texts() As List(Of String)
        ' The lines of each text are joined with "|" so a multi-line text node compares as one
        ' string, e.g. the header "BOR #|STA.|...".
        Return HostRuntime.ActiveModel.Elements.Where(Function(e) e.Type = "Text" OrElse e.Type = "TextNode").Select(Function(e) String.Join("|", TextData.Lines(e))).ToList()
    End Function

    <Fact>
    Public Sub Dialog_DrawsTheSptBoringsOneSheetEach()
        NewDesign(True)
        Dim output As String
        Using driver As New ModalDriver()
            driver.On(Of frmSPT)(AnswerWithProject(False, False))
            output = Ustation.Ustation.Run("UstnBoringSheets Dialog")
            ' Messages are checked inside the Using, while the driver still holds them.
            Assert.Empty(driver.Messages)
        End Using
        Assert.Contains("UstnBoringSheets", output)

        ' soil boxes: two layers of B-1, one of B-2, and a legend square for each patterned soil of each sheet
        Dim boxes As List(Of ElementData) = Elements("Shape")
        Assert.All(boxes, Sub(b) Assert.Equal("Soilboxes_dp", b.Level))
        Assert.Equal(3 + 3, boxes.Count)
        ' Pattern values start with the cell name and a semicolon, so the six boxes split into
        ' four sand and two clay.
        Assert.Equal(4, boxes.Where(Function(b) b.Values.ContainsKey("pattern") AndAlso b.Values("pattern").StartsWith("pat-Sand;")).Count)
        Assert.Equal(2, boxes.Where(Function(b) b.Values.ContainsKey("pattern") AndAlso b.Values("pattern").StartsWith("pat-Clay;")).Count)
        ' B-1's sand box runs from its top down 5 units (10 ft at half scale)
        Dim sand As ElementData = boxes(0)
        Dim uor As Double = HostRuntime.ActiveModel.UorPerMaster
        ' Points(0) and Points(2) are taken as opposite corners of the box. Dividing their Y
        ' difference by UorPerMaster gives master units, compared to 6 decimals.
        Assert.Equal(5.0, (sand.Points(0).Y - sand.Points(2).Y) / uor, 6)

        Dim all As List(Of String) = Texts()
        ' "25/3""" is the text 25/3" with its quote doubled for VB.
        For Each expected As String In {"12", "25/3""", "30", "8", "10", "Gray Sand (SP)", "Clay with shells", "Sand", "Clay"}
            Assert.Contains(expected, all)
        Next
        Assert.Contains(all, Function(t) t.StartsWith("Boring Terminated") AndAlso t.Contains("at Elev. 5ft") AndAlso t.Contains("Casing Length 6ft") AndAlso t.Contains("Grout Qty. 2 bags"))
        Assert.Contains(all, Function(t) t = "BOR #|STA.|OFF.|ELEV.|DATE|DRILLER|HAMMER")
        Assert.Contains(all, Function(t) t.StartsWith("B-1|101+00|25 LTft. RT CL Baseline|25 ft.|2020-04-01|Acme Drilling|Auto"))
        ' elevation scale labels every 5 ft
        Assert.Contains("25", all)
        Assert.Contains("20", all)
        ' casing lines at weight 6, water marks from the library for B-1 only
        Assert.Equal(2, HostRuntime.ActiveModel.Elements.Where(Function(e) e.Type = "Line" AndAlso e.Values.ContainsKey("weight") AndAlso e.Number("weight") = 6).Count)
        ' Cells come out in drawing order: WaterElev first, then 24hr-WaterElev.
        Assert.Equal({"WaterElev", "24hr-WaterElev"}, Elements("Cell").Select(Function(c) c.Values("name")))
    End Sub

    <Fact>
    Public Sub Dialog_TwoBoringsOnASheetGetOneScaleMarkEachInTheStandardStyle()
        NewDesign(True)
        Using driver As New ModalDriver()
            driver.On(Of frmSPT)(AnswerWithProject(True, True, perSheet:="2"))
            Ustation.Ustation.Run("UstnBoringSheets Dialog")
            Assert.Empty(driver.Messages)
        End Using
        ' With two borings on the sheet, exactly two "N" texts appear, each in PELTELIN (Small).
        Dim marks As List(Of ElementData) = Elements("Text").Where(Function(e) String.Join("|", TextData.Lines(e)) = "N").ToList()
        Assert.Equal(2, marks.Count)
        Assert.All(marks, Sub(m) Assert.Equal("PELTELIN (Small)", m.Values("textstyle")))
    End Sub

    <Fact>
    Public Sub Dialog_FillsAsphaltBlackAndLeavesACavityUnpatterned()
        Dim project As String = Path.Combine(dir, "project.xml")
        ' The edited copy is written into the test folder, so the shared project.xml stays as
        ' other tests expect. Only the Sand soil directly followed by reportedTestResult becomes
        ' the cavity.
        File.WriteAllText(project, File.ReadAllText(gmlFile).Replace("Soil=""Clay""", "Soil=""Asphalt""").Replace("Soil=""Sand"" reportedTestResult", "Soil=""None (Cavity)"" reportedTestResult"))
        NewDesign(True)
        Using driver As New ModalDriver()
            driver.On(Of frmSPT)(AnswerWithProject(False, False, project:=project))
            Ustation.Ustation.Run("UstnBoringSheets Dialog")
            Assert.Empty(driver.Messages)
        End Using
        ' B-1's sand and asphalt boxes and their two legend swatches, B-2's cavity box
        Dim boxes As List(Of ElementData) = Elements("Shape")
        ' Two boxes carry a fill (the asphalt box and its swatch), two carry a pattern (sand), and
        ' the cavity has neither.
        Assert.Equal(5, boxes.Count)
        Assert.Equal(2, boxes.Where(Function(b) b.Values.ContainsKey("fill")).Count)
        Assert.Equal(2, boxes.Where(Function(b) b.Values.ContainsKey("pattern")).Count)
    End Sub

    <Fact>
    Public Sub Dialog_WithLabResultsQueuesANoteForEachRockRunAndSoilSpecimen()
        NewDesign(True)
        Dim output As String
        Using driver As New ModalDriver()
            driver.On(Of frmSPT)(AnswerWithProject(True, True))
            output = Ustation.Ustation.Run("UstnBoringSheets Dialog")
            Assert.Empty(driver.Messages)
        End Using
        ' ControlChars.Cr separates the lines of each queued note. "Elevation: " is followed by
        ' nothing.
        Assert.Contains("[WORDPROC] firstline Core: R-1" & ControlChars.Cr & "Elevation: " & ControlChars.Cr & "From: 11ft" & ControlChars.Cr & "To: 6ft" & ControlChars.Cr & "REC: 90%" & ControlChars.Cr & "RQD: 70%" & ControlChars.Cr & "qu: 450psi" & ControlChars.Cr & "qu: 500psi" & ControlChars.Cr & "qt: 60psi", output)
        Assert.Contains("[WORDPROC] firstline -200=12.35" & ControlChars.Cr & "LL=40" & ControlChars.Cr & "PI=20", output)
    End Sub

    <Fact>
    Public Sub Dialog_NamesEveryMissingResourceAndDrawsNothing()
        ' Leaving out the resources and giving plot scale "-1" makes every check fail at once.
        NewDesign(False, "-1")
        Using driver As New ModalDriver()
            driver.On(Of frmSPT)(AnswerWithProject(False, False))
            Ustation.Ustation.Run("UstnBoringSheets Dialog")
            ' Single throws unless there is exactly one message, so all the problems must arrive
            ' together in that one box.
            Dim message As String = driver.Messages.Single()
            Assert.StartsWith("MicroStation resources errors detected: ", message)
            For Each missing As String In {"Plot Scale must be a positive value", "Textstyle: PELTELIN (Small) not found", "Textstyle: Text GeoDimensions (CB) not found",
                                           "Dimensionstyle: PELTELIN_GeoLab not found", "Level: TextGeotech not found", "Level: GeotechMisc not found", "Level: Soilboxes_dp not found"}
                Assert.Contains(missing, message)
            Next
            ' No form was shown and nothing was drawn, so the resource check stops the key-in
            ' before frmSPT opens.
            Assert.Empty(driver.Forms)
        End Using
        Assert.Empty(HostRuntime.ActiveModel.Elements)
    End Sub

    <Fact>
    Public Sub Dialog_CancelledShowsThatThereIsNoSptData()
        NewDesign(True)
        Using driver As New ModalDriver()
            ' Cancel is pressed through its own handler, as a user would press it.
            driver.On(Of frmSPT)(Sub(f) ModalDriver.Call(f, "btnCancel_Click", Nothing, EventArgs.Empty))
            Ustation.Ustation.Run("UstnBoringSheets Dialog")
            Assert.Equal("Project XML file contains no SPT data", driver.Messages.Single())
        End Using
        ' After the cancel, the model holds no elements.
        Assert.Empty(HostRuntime.ActiveModel.Elements)
    End Sub
End Class
