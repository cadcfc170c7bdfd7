Imports System.IO
Imports System.Windows.Forms
Imports NorteVan
Imports NorteVan.TorsaLia
Imports Ustation
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The SPT data reader: getProjectData's dialog answered as a user would (through the form's own handlers), the GML
''' reader, and frmSPT's checks, on the GML project made for the tests (Data/project.xml).
''' </summary>
Public Class NorteVanTests
    ''' <summary>
    ''' The project file lies next to the test assembly, under Data.
    ''' </summary>
    Private ReadOnly gmlFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "project.xml")

    ''' <summary>
    ''' Find with searchAllChildren True searches nested containers; with no match, taking (0)
    ''' throws rather than returning Nothing.
    ''' </summary>
    Private Shared Function Ctl(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub GetProjectData_ConvertsEachSptHoleOfTheChosenFile()
        Dim geotech As New GeotechClass
        Dim bores As List(Of SPTBore)
        Using driver As New ModalDriver()
            ' The handler fills the dialog as a user would and presses the draw button through its
            ' own Click handler.
            driver.On(Of frmSPT)(Sub(f)
                                     Ctl(Of TextBox)(f, "txtFilename").Text = gmlFile
                                     Ctl(Of TextBox)(f, "txtNumBoresPerSheet").Text = "3"
                                     ' The scale value 50 comes out as yscale 0.5.
                                     Ctl(Of NumericUpDown)(f, "nudScale").Value = 50
                                     Ctl(Of CheckBox)(f, "cbRockResults").Checked = True
                                     ModalDriver.Call(f, "Button1_Click", Nothing, EventArgs.Empty)
                                 End Sub)
            ' getProjectData shows frmSPT modally; the handler above runs inside this call.
            bores = geotech.getProjectData()
            ' No message box appeared, so every field passed its checks.
            Assert.Empty(driver.Messages)
        End Using

        Assert.Equal(0.5, geotech.yscale)
        Assert.Equal(3, geotech.boresPerSheet)
        Assert.True(geotech.plotRockResults)
        ' Only rock results were checked, so soil results stay off.
        Assert.False(geotech.plotSoilResults)
        Assert.Equal({"B-1", "B-2"}, bores.Select(Function(b) b.BoreNum))

        Dim b1 As SPTBore = bores(0)
        Assert.Equal(25.0, b1.Elevation)
        Assert.Equal("2 bags", b1.GroutQuantity)
        Assert.Equal("Acme Drilling", b1.Driller)
        Assert.Equal("5", b1.BoreTerminated)
        Assert.Equal({"Sand", "Clay"}, b1.Material.Select(Function(m) m.Soil))
        ' Strata meet without a gap: Sand runs 0 to 5 and Clay 5 to 10.
        Assert.Equal({0.0, 5.0, 5.0, 10.0}, {b1.Material(0).TopOfStrata, b1.Material(0).BottomOfStrata, b1.Material(1).TopOfStrata, b1.Material(1).BottomOfStrata})
        ' Counts stay text, so a refusal reading such as 25/3" is kept as written.
        Assert.Equal({"12", "25/3""", "30"}, b1.BlowData.Select(Function(d) d.Count))
        Assert.Equal({2.5, 6.0, 10.0}, b1.BlowData.Select(Function(d) d.Depth))
        Assert.Equal({"Gray Sand (SP)", "Clay with shells"}, b1.Labels.Select(Function(l) l.Label))
        Dim rock As LabRock = b1.LabRockData.Single()
        ' Top and bottom elevations, then the plot range.
        Assert.Equal({11.0, 6.0, 7.0, 9.5}, {rock.topElev, rock.bottomElev, rock.topOfPlot, rock.bottomOfPlot})
        Assert.Equal({"450", "500"}, rock.quData)
        Assert.Equal({"60"}, rock.qtData)
        Dim specimen As SoilSpecimenData = b1.LabSoilData.Single().tube.Single()   ' the sieve-only specimen is dropped
        ' Percent200 is kept as text with every digit of the file.
        Assert.Equal("12.3456", specimen.Percent200)
        Assert.Equal(6.25, specimen.bottomOfPlot)

        ' The second bore ends at 15.5, and its single stratum runs 0 to 4.
        Assert.Equal("15.5", bores(1).BoreTerminated)
        Assert.Equal({0.0, 4.0}, {bores(1).Material.Single().TopOfStrata, bores(1).Material.Single().BottomOfStrata})
    End Sub

    <Fact>
    Public Sub GetProjectData_KeepsABoringEndingAtAStratumChangeAndEveryLabTube()
        ' A new temp file for each run, holding an edited copy of the project.
        Dim ended As String = Path.Combine(Path.GetTempPath(), "gml-" & Guid.NewGuid().ToString("N") & ".xml")
        ' The first Replace marks the reading at depth 8 as a stratum change; the second inserts
        ' tube T-2 after each closing Tube tag.
        File.WriteAllText(ended, File.ReadAllText(gmlFile) _
            .Replace("<SPT_Data Depth=""8"" reportedTestResult=""10"" />", "<SPT_Data Depth=""8"" Soil=""Stratum Change"" reportedTestResult=""10"" />") _
            .Replace("</Tube>", "</Tube><Tube Tube_Name=""T-2""><Soil_Specimen LL=""30"" StartDepth=""17"" EndDepth=""18""><Sieve_Analysis><Percentage /></Sieve_Analysis></Soil_Specimen></Tube>"))
        Dim bores As List(Of SPTBore)
        Using driver As New ModalDriver()
            driver.On(Of frmSPT)(Sub(f)
                                     Ctl(Of TextBox)(f, "txtFilename").Text = ended
                                     ' Only the file is set; the other fields keep their defaults.
                                     ModalDriver.Call(f, "Button1_Click", Nothing, EventArgs.Empty)
                                 End Sub)
            bores = New GeotechClass().getProjectData()
            Assert.Empty(driver.Messages)
        End Using
        File.Delete(ended)

        Assert.Equal({"B-1", "B-2"}, bores.Select(Function(b) b.BoreNum))
        ' The added tube's specimen has an LL value, so unlike a sieve-only specimen it is kept
        ' along with its tube.
        Assert.Equal({"T-1", "T-2"}, bores(0).LabSoilData.Select(Function(t) t.tubeName))
        Assert.Equal("30", bores(0).LabSoilData(1).tube.Single().LL)
    End Sub

    <Fact>
    Public Sub GetProjectData_CancelGivesNothingAfterWarningOfABadBoreCount()
        Dim geotech As New GeotechClass
        Using driver As New ModalDriver()
            driver.On(Of frmSPT)(Sub(f)
                                     ' A count that is not a number.
                                     Ctl(Of TextBox)(f, "txtNumBoresPerSheet").Text = "many"
                                     ' Cancel is pressed instead of draw.
                                     ModalDriver.Call(f, "btnCancel_Click", Nothing, EventArgs.Empty)
                                 End Sub)
            ' Cancel gives Nothing, yet the bad count is still reported once.
            Assert.Null(geotech.getProjectData())
            Assert.StartsWith("Number of Bores per Sheet must be positive integer value", driver.Messages.Single())
        End Using
    End Sub

    <Fact>
    Public Sub FrmSPT_DrawRefusesABadCountOrAMissingFileAndBrowseFillsThePath()
        ' The form is shown modeless, so its handlers are called directly; any file dialog is
        ' answered with gmlFile.
        Using driver As New ModalDriver(), form As New frmSPT()
            driver.OnFileDialog(Function(d) gmlFile)
            form.Show()
            Dim count As TextBox = Ctl(Of TextBox)(form, "txtNumBoresPerSheet")
            Dim fileBox As TextBox = Ctl(Of TextBox)(form, "txtFilename")
            ' The error provider is a private field, read by reflection to see which box it marks.
            Dim errors As ErrorProvider = ModalDriver.Field(Of ErrorProvider)(form, "_errorProv1")
            ' Kept to prove that refused draws leave gmlData untouched.
            Dim original As GML = form.gmlData

            ' "x" is not a number: the error provider marks the box.
            count.Text = "x"
            ModalDriver.Call(form, "Button1_Click", Nothing, EventArgs.Empty)
            Assert.Equal("Number of Bores Per Sheet must be a positive integer value", errors.GetError(count))
            ' "0" is a number but not positive: this case is reported in a message box instead.
            count.Text = "0"
            ModalDriver.Call(form, "Button1_Click", Nothing, EventArgs.Empty)
            Assert.Equal("Number of Bores Per Sheet must be a positive integer value", driver.Messages.Single())
            count.Text = "2"
            ' A path with no file behind it is refused with an error on the file box.
            fileBox.Text = gmlFile & ".missing"
            ModalDriver.Call(form, "Button1_Click", Nothing, EventArgs.Empty)
            Assert.Equal("File Must Exist", errors.GetError(fileBox))
            ' After each refused draw, gmlData is unchanged and the form stays open.
            Assert.Same(original, form.gmlData)
            Assert.True(form.Visible)

            ' Browse fills the path from the file dialog.
            ModalDriver.Call(form, "btnBrowse_Click", Nothing, EventArgs.Empty)
            Assert.Equal(gmlFile, fileBox.Text)
            ModalDriver.Call(form, "Button1_Click", Nothing, EventArgs.Empty)
            ' With good values, draw sets DialogResult to OK and loads the GML.
            Assert.Equal(DialogResult.OK, form.DialogResult)
            Assert.Equal("B-1", form.gmlData.GMLProject.SubsurfaceEntries(0).HoleEntries(0).Hole_Name)
        End Using
    End Sub

    <Fact>
    Public Sub FrmSPT_FieldValidationHoldsFocusOnBadValues()
        Using form As New frmSPT()
            form.Show()
            ' Cancel set to True keeps focus on the control being validated.
            Dim args As New System.ComponentModel.CancelEventArgs()
            Ctl(Of TextBox)(form, "txtNumBoresPerSheet").Text = "-2"
            ModalDriver.Call(form, "txtNumBoresPerSheet_Validating", Nothing, args)
            Assert.True(args.Cancel)
            args = New System.ComponentModel.CancelEventArgs()
            ' An empty file name is refused.
            Ctl(Of TextBox)(form, "txtFilename").Text = ""
            ModalDriver.Call(form, "txtFilename_Validating", Nothing, args)
            Assert.True(args.Cancel)
            args = New System.ComponentModel.CancelEventArgs()
            ' An existing file passes.
            Ctl(Of TextBox)(form, "txtFilename").Text = gmlFile
            ModalDriver.Call(form, "txtFilename_Validating", Nothing, args)
            Assert.False(args.Cancel)
        End Using
    End Sub

    <Fact>
    Public Sub GmlRead_ReportsAFileItCannotReadAndGivesNothing()
        Dim bad As String = Path.Combine(Path.GetTempPath(), "gml-" & Guid.NewGuid().ToString("N") & ".xml")
        ' Valid XML, but in a namespace the reader does not expect.
        File.WriteAllText(bad, "<GML xmlns=""urn:other""><Project/></GML>")
        Using driver As New ModalDriver()
            ' Read gives Nothing for the file it cannot read, and a missing file leaves GMLProject
            ' Nothing.
            Assert.Null(GML.Read(bad))
            Assert.Null(New GML(bad & ".none").GMLProject)
            ' The first message starts with the routine name and the failing file's path.
            Assert.StartsWith("Error in GML.Read routine" & vbLf & "File: " & bad, driver.Messages(0))
            ' Each of the two failed reads shows one message.
            Assert.Equal(2, driver.Messages.Count)
        End Using
        File.Delete(bad)
    End Sub
End Class
