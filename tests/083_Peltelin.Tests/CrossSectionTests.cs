/*
 * Tests the cross-section program in-process, using temp files and private members reached by
 * reflection. The constructor creates a folder and routes each MessageBoxEx into the driver's
 * Messages, answered with boxAnswer. Start registers the file dialog's answer and then builds the
 * startup form and the Application over it. Messages builds an ApplicationMessages for sending
 * host messages. Tests call private menu handlers through Call and check the application's state,
 * its data set tables and the files written. Dispose closes every form of the program's assembly,
 * then the main form, the startup form and the driver.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Peltelin;
using Peltelin.XS.Dialogs;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// Peltelin.XS: started by the host's MDL side with its window handle as first argument it talks to the host by window
// messages (user32, not to be had here); started without one it converts a cross-section LandXML file to GEN with the
// main form hidden. The tests start it that way (the startup form's Application, as on its first activation) and feed
// the host's messages to RunMessage of a dispatcher built without its window (host requests answer empty).
public class CrossSectionTests : IDisposable
{
    /// <summary>
    /// Lets Call find private, static and public methods alike; GetMethod throws
    /// AmbiguousMatchException if a name has overloads.
    /// </summary>
    private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
    private readonly string folder = Path.Combine(Path.GetTempPath(), "xs-" + Guid.NewGuid().ToString("N"));
    /// <summary>
    /// One driver lives for the whole test, unlike the using-scoped drivers in the other files;
    /// Dispose releases it last.
    /// </summary>
    private readonly Ustation.ModalDriver driver = new Ustation.ModalDriver();
    private ApplicationStartupForm startup;
    private Peltelin.Application app;
    /// <summary>
    /// Read each time a box appears, so a test can change the answer between calls, as the export
    /// test does.
    /// </summary>
    private string boxAnswer = "OK";

    public CrossSectionTests()
    {
        Directory.CreateDirectory(folder);
        // Application.ShowMessageBox's box: its text is kept and it is answered OK (or the test's boxAnswer).
        driver.On<Peltelin.Dialogs.MessageBoxEx.MessageBoxEx>(box =>
        {
            driver.Messages.Add(box.Text);
            box.Close(boxAnswer);
        });
    }

    public void Dispose()
    {
        // The forms are copied to a list first, because disposing a form removes it from OpenForms
        // during the loop.
        foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
        {
            // Forms from other assemblies are left alone.
            if (form.GetType().Assembly != typeof(Peltelin.Application).Assembly) continue;
            if (form is Main main) main.AllowClose = true;
            form.Dispose();
        }
        // Null-conditional because a test may never call Start; the test that runs Main leaves app
        // and startup null.
        app?.MainForm?.Dispose();
        startup?.Dispose();
        driver.Dispose();
        // A delete failure, such as a file still open, is ignored so cleanup never fails the test.
        try { Directory.Delete(folder, true); } catch { }
    }

    private static object Call(object target, string method, params object[] args)
        => target.GetType().GetMethod(method, Any).Invoke(target, args);

    private Peltelin.Application Start(string landxml_answer)
    {
        // Registered before the forms are built, because the first test expects the conversion
        // done as soon as Start returns; Start(null) gives any dialog a null answer.
        driver.OnFileDialog(d => landxml_answer);
        // An empty argument array means no host window handle comes first.
        startup = new ApplicationStartupForm(new string[0]);
        app = new Peltelin.Application(startup);
        return app;
    }

    private ApplicationMessages Messages()
    {
        // GetUninitializedObject runs no constructor, so every field except App keeps its default
        // value.
        var messages = (ApplicationMessages)FormatterServices.GetUninitializedObject(typeof(ApplicationMessages));
        messages.App = app;
        return messages;
    }

    private string LandXml(string cross_sections)
    {
        // Always the same path, so a second call overwrites the file, which the refusal test
        // relies on.
        string path = Path.Combine(folder, "sections.xml");
        File.WriteAllText(path, "<?xml version=\"1.0\"?><LandXML xmlns=\"http://www.landxml.org/schema/LandXML-1.2\"><Alignments>"
            + "<Alignment name=\"CL\"><CrossSects>" + cross_sections + "</CrossSects></Alignment></Alignments></LandXML>");
        return path;
    }

    [Fact]
    public void Start_without_a_host_converts_the_chosen_landxml_cross_sections_to_gen_and_closes()
    {
        // Each PntList2D holds pairs, so "-50 10.5 0 11 50 10.25" becomes the three lines "-50
        // 10.5", "0 11" and "50 10.25". Each surface is written as "XS station name", then its
        // points, then END.
        string landxml = LandXml(
            "<CrossSect sta=\"1000\"><CrossSectSurf name=\"Ground_EX\"><PntList2D>-50 10.5 0 11 50 10.25</PntList2D></CrossSectSurf>"
            + "<CrossSectSurf name=\"Design\"><PntList2D>-20 12 20 12</PntList2D></CrossSectSurf></CrossSect>"
            + "<CrossSect sta=\"1100\"><CrossSectSurf name=\"Ground_EX\"><PntList2D>-50 9 50 9.5</PntList2D></CrossSectSurf></CrossSect>");
        Start(landxml);

        Assert.Empty(driver.Messages);
        Assert.False(app.MainForm.Visible);
        Assert.True(app.Digitizer.bLandXmlFile);
        Assert.Equal(new[] { "XS 1000 Ground_EX", "-50 10.5", "0 11", "50 10.25", "END", "XS 1000 Design", "-20 12", "20 12", "END",
            "XS 1100 Ground_EX", "-50 9", "50 9.5", "END" }, File.ReadAllLines(Path.ChangeExtension(landxml, ".gen")));
        // Either outcome passes: the startup form is disposed or only hidden.
        Assert.True(startup.IsDisposed || !startup.Visible);
    }

    [Fact]
    public void Program_started_without_arguments_asks_for_the_landxml_file_converts_it_and_ends()
    {
        string landxml = LandXml("<CrossSect sta=\"1000\"><CrossSectSurf name=\"Ground_EX\"><PntList2D>-50 9 50 9.5</PntList2D></CrossSectSurf></CrossSect>");
        driver.OnFileDialog(d => landxml);
        // Stays true unless the guard timer fires.
        bool ended = true;
        // The program's Main as its start runs it, ended here if it has not ended by itself after 20 s.
        using (var guard = new Timer { Interval = 20000, Enabled = true })
        {
            guard.Tick += (s, e) => { ended = false; System.Windows.Forms.Application.ExitThread(); };
            // The static Main is invoked with a null target and its string[] wrapped as the single
            // argument.
            typeof(ApplicationStartupForm).GetMethod("Main", Any).Invoke(null, new object[] { new string[0] });
        }
        Assert.True(ended);
        Assert.True(File.Exists(Path.ChangeExtension(landxml, ".gen")));
    }

    [Fact]
    public void Conversion_refuses_a_file_without_cross_sections_or_with_an_odd_point_list()
    {
        // The CrossSects element is empty.
        string landxml = LandXml("");
        Start(landxml);
        // The message names the file, and it must be the only one.
        Assert.Equal(new[] { "No cross sections in the LandXML file: " + landxml }, driver.Messages);

        // Overwrites the same file; the three numbers "-50 10.5 0" leave the last value without a
        // partner.
        LandXml("<CrossSect sta=\"1000\"><CrossSectSurf name=\"Ground_EX\"><PntList2D>-50 10.5 0</PntList2D></CrossSectSurf></CrossSect>");
        // The conversion is rerun directly on the existing Digitizer, which reads the same path.
        app.Digitizer.ConvertLandXMLtoGEN();
        Assert.Equal("Invalid point list at station 1000, surface Ground_EX.", driver.Messages.Last());
        // Neither attempt may leave a GEN file behind.
        Assert.False(File.Exists(Path.ChangeExtension(landxml, ".gen")));
    }

    [Fact]
    public void Main_menu_opens_drainage_with_the_settings_pipe_types_and_its_ratio_and_buffer_settings()
    {
        Start(null);
        Call(app.MainForm, "mnuReportsERSDrainage_Click", null, EventArgs.Empty);
        Drainage drainage = app.Drainage;
        Assert.True(drainage.Visible);
        Assert.Same(drainage, app.PrimaryForm);
        // Defaults before any dialog changes them: ratio 2 and buffer above 150.
        Assert.Equal(2, app.XsRatioValue);
        Assert.Equal(150.0, app.XsBufferAboveElev);
        // The private PipeTypeList field is read as an ArrayList of PipeType.
        var types = (System.Collections.ArrayList)drainage.GetType().GetField("PipeTypeList", Any).GetValue(drainage);
        Assert.Equal(new[] { "Round Concrete Pipe", "Elliptical Concrete Pipe" },
            types.Cast<Peltelin.XS.Methods.Drainage.PipeType>().Select(t => t.DisplayValue));

        Call(drainage, "mnuRatio_Click", null, EventArgs.Empty);
        var ratio = Assert.IsType<XsRatioDialog>(app.ModalForm);
        // "0" is refused: the box text is recorded and the same dialog stays open for the next
        // try.
        ratio.txtRatio.Text = "0";
        ratio.btnOK.PerformClick();
        Assert.Equal("The ratio must be a whole number of 1 or more.", driver.Messages.Single());
        ratio.txtRatio.Text = "5";
        ratio.btnOK.PerformClick();
        Assert.Equal(5, app.XsRatioValue);
        // An accepted OK clears ModalForm.
        Assert.Null(app.ModalForm);

        Call(drainage, "mnuSettingsSearchAreaBuffer_Click", null, EventArgs.Empty);
        var buffer = Assert.IsType<SearchAreaBufferDialog>(app.ModalForm);
        buffer.txtAbove.Text = "200";
        // The buffer below accepts a fractional value.
        buffer.txtBelow.Text = "60.5";
        buffer.btnOK.PerformClick();
        Assert.Equal(200.0, app.XsBufferAboveElev);
        Assert.Equal(60.5, app.XsBufferBelowElev);

        // The host closing the dialog (DrainageCMD:CloseApplication).
        Assert.Equal("", Messages().RunMessage("DrainageCMD:CloseApplication"));
        Assert.True(drainage.IsDisposed || !drainage.Visible);
    }

    [Fact]
    public void Drainage_saving_a_never_saved_file_asks_for_its_name_and_export_keeps_the_overwrite_or_cancel_choice()
    {
        Start(null);
        Call(app.MainForm, "mnuReportsERSDrainage_Click", null, EventArgs.Empty);
        Drainage drainage = app.Drainage;
        string data = Path.Combine(folder, "runs.xml");
        // Any question box is answered Yes, and any file dialog returns the data path.
        driver.OnMessageBox(text => DialogResult.Yes).OnFileDialog(d => data);
        // The changes are marked unsaved, so closing must save them, and with no file name yet it
        // asks for one.
        drainage.SaveChangesFlag = true;
        Call(drainage, "mnuFileClose_Click", null, EventArgs.Empty);
        Assert.True(File.Exists(data));

        // The new run is added to the application's PipeRuns table, which the export writes from.
        DataRow run = app.XsDataSet.Tables["PipeRuns"].NewRow();
        run["RunLabel"] = "Run 1"; run["FIN"] = "123456-1-52-01"; run["S1Label"] = "S-1"; run["S2Label"] = "S-2";
        run["PipeType"] = "Round Concrete Pipe"; run["PipeSize"] = 18.0; run["PipeLength"] = 100.0;
        app.XsDataSet.Tables["PipeRuns"].Rows.Add(run);
        drainage.SaveChangesFlag = true;
        // Points the export at an existing file holding "old\n", so the overwrite question is
        // asked.
        drainage.DLBFilename = Path.Combine(folder, "plot.dle");
        File.WriteAllText(drainage.DLBFilename, "old\n");
        // The question box: Cancel exports nothing, Yes overwrites, No appends.
        boxAnswer = "Cancel";
        Call(drainage, "mnuFileExportToDLB_Click", null, EventArgs.Empty);
        Assert.Equal("old\n", File.ReadAllText(drainage.DLBFilename));
        boxAnswer = "Yes";
        Call(drainage, "mnuFileExportToDLB_Click", null, EventArgs.Empty);
        string[] written = File.ReadAllLines(drainage.DLBFilename);
        // Yes replaced the old content with exactly one line.
        Assert.StartsWith("D 123456", Assert.Single(written));
        boxAnswer = "No";
        Call(drainage, "mnuFileExportToDLB_Click", null, EventArgs.Empty);
        // No appended the same line after the first one.
        Assert.Equal(new[] { written[0], written[0] }, File.ReadAllLines(drainage.DLBFilename));
        // The export wrote the plot file, not the data file: its changes are still unsaved.
        Assert.True(drainage.SaveChangesFlag);
    }

    [Fact]
    public void Temp_folder_is_empty_for_a_config_of_another_root_or_a_registry_key_without_the_value()
    {
        Start(null);
        // Both keys are created with no values, so the "Missing" value read below is absent.
        using (Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PeltelinXsTest")) { }
        using (Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\PeltelinXsTest")) { }
        try
        {
            // DocPath is placed in the test folder before each LoadDocument.
            var config = new ApplicationConfig(app);
            config.DocPath = Path.Combine(folder, "Peltelin.XS_Config.xml");
            // Three cases: a root element other than XS_Config, a machine key without the value
            // but with a subfolder, and a user key without the value and with no subfolder.
            foreach (string xml in new[] {
                "<Other><TempFolderPath><FullPath>D:/tmp</FullPath></TempFolderPath></Other>",
                "<XS_Config><TempFolderPath><Registry key=\"HKEY_LOCAL_MACHINE\\SOFTWARE\\PeltelinXsTest\" subkey=\"Missing\" subfolder=\"xs\"/></TempFolderPath></XS_Config>",
                "<XS_Config><TempFolderPath><Registry key=\"HKEY_CURRENT_USER\\Software\\PeltelinXsTest\" subkey=\"Missing\"/></TempFolderPath></XS_Config>" })
            {
                File.WriteAllText(config.DocPath, xml);
                config.LoadDocument();
                Assert.Equal("", config.GetTempFolderPath());
            }
        }
        finally
        {
            // Passing false means no exception if a key is already gone.
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\PeltelinXsTest", false);
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(@"Software\PeltelinXsTest", false);
        }
    }

    [Fact]
    public void Unpaved_shoulder_search_passes_over_a_one_point_line_to_the_shoulder_beyond_it()
    {
        Start(null);
        // A fresh data set holding only the two tables built below.
        app.XsDataSet = new DataSet("XSData");
        var tables = new Peltelin.XS.Methods.XsDataSetMethods(app);
        tables.BuildSurfaceLinesTable();
        tables.BuildLinePointsTable();
        DataTable lines = app.XsDataSet.Tables["SurfaceLines"], points = app.XsDataSet.Tables["LinePoints"];
        // A one-point line at the search point (sorted first by Max_x), and the shoulder that starts there.
        DataRow dot = lines.Rows.Add(null, 1, "ShldrUnpaved_PX", "", 0.0, 10.0, 0.0, 0.0, 10.0, 0.0, 0.0);
        points.Rows.Add(null, dot["ID"], 1, 0.0, 0.0, 10.0, 0.0, 0.0);
        DataRow shoulder = lines.Rows.Add(null, 1, "ShldrUnpaved_PX", "", 10.0, 10.0, -1.0, 0.0, 20.0, 0.0, 0.0);
        points.Rows.Add(null, shoulder["ID"], 1, 0.0, 0.0, 10.0, 0.0, 0.0);
        points.Rows.Add(null, shoulder["ID"], 2, 0.0, 0.0, 20.0, -1.0, 0.0);

        // The first two slots take the method's results: they start as "" and -1 and must come
        // back as the shoulder's ID and 1.
        object[] args = { "", -1, "1", 10.0, 0.0, 0.0, 1 };
        Call(new Peltelin.XS.Methods.XSCellMethods(app), "FindEndOfUnpavedShoulder", args);
        Assert.Equal(shoulder["ID"].ToString(), args[0]);
        Assert.Equal(1, args[1]);
    }

    [Fact]
    public void Earthwork_report_writes_its_typical_sections_into_the_plot_file()
    {
        Start(null);
        // Opens the earthwork form, whose data set tables are filled below.
        Call(app.MainForm, "mnuReportsERSEarthwork_Click", null, EventArgs.Empty);
        Embankment embankment = app.Embankment;
        Assert.True(embankment.Visible);
        DataTable sections = app.XsDataSet.Tables["EmbankmentTypicalSectionData"];
        DataRow row = sections.NewRow();
        row["FinNo"] = "123456-1-52-01"; row["Location"] = "SR 60"; row["Alignment"] = "CL";
        row["BeginStation"] = 1000.0; row["BeginRegion"] = 1; row["EndStation"] = 1500.0; row["EndRegion"] = 1;
        row["LimitType"] = "ROAD"; row["Surface"] = 0.5; row["Base"] = 1.0; row["Subgrade"] = 1.0; row["Undercut"] = 2.0;
        row["Pad1Name"] = "Shoulder Pad"; row["Pad1"] = 0.25;
        // The other three pads have blank names and zero thickness.
        foreach (string pad in new[] { "Pad2", "Pad3", "Pad4" }) { row[pad + "Name"] = ""; row[pad] = 0.0; }
        sections.Rows.Add(row);
        // Cells of the alignment in and past the section's stations, and the density log run at the first.
        DataTable cells = app.XsDataSet.Tables["XSCells"];
        // Station 1200 lies between the section's 1000 and 1500, and 1800 lies past its end.
        DataRow inside = cells.Rows.Add(null, "", "", "CL", 1, 1200.0);
        cells.Rows.Add(null, "", "", "CL", 1, 1800.0);
        DataRow run = app.XsDataSet.Tables["EmbankmentDensityLogRuns"].NewRow();
        // Links the run to the cell at 1200 and to the section row.
        run["XSCell_ID"] = inside["ID"]; run["EmbankmentSection_ID"] = row["ID"]; run["Proposed"] = 12.5; run["Existing"] = 10.25;
        app.XsDataSet.Tables["EmbankmentDensityLogRuns"].Rows.Add(run);

        embankment.PlotFilename = Path.Combine(folder, "ers.txt");
        embankment.GeneratePlotFile(false);
        Assert.Empty(driver.Messages);
        string[] lines = File.ReadAllLines(embankment.PlotFilename);
        // Three decimals are written without a leading zero below 1: Surface 0.5 appears as
        // ".500", Proposed 12.5 as "12.500" and Existing 10.25 as "10.250".
        Assert.Equal(3, lines.Length);
        Assert.StartsWith("E 123456", lines[0]);
        Assert.Contains(".500", lines[0]);
        Assert.Contains("SP", lines[0]);
        Assert.StartsWith("L 1", lines[1]);
        Assert.EndsWith("12.500", lines[1]);
        Assert.StartsWith("L 2", lines[2]);
        Assert.EndsWith("10.250", lines[2]);

        // The host's close message clears app.Embankment, while the drainage close only disposes
        // or hides its form.
        Assert.Equal("", Messages().RunMessage("EmbankmentCMD:CloseApplication"));
        Assert.Null(app.Embankment);
    }

    [Fact]
    public void Earthwork_plot_file_failed_on_a_blank_thickness_is_written_once_the_cell_is_filled()
    {
        Start(null);
        Call(app.MainForm, "mnuReportsERSEarthwork_Click", null, EventArgs.Empty);
        Embankment embankment = app.Embankment;
        DataTable sections = app.XsDataSet.Tables["EmbankmentTypicalSectionData"];
        DataRow row = sections.NewRow();
        // Surface is never set here, so it stays blank.
        row["FinNo"] = "123456-1-52-01"; row["Location"] = "SR 60"; row["Alignment"] = "CL"; row["LimitType"] = "ROAD";
        row["BeginStation"] = 1000.0; row["BeginRegion"] = 1; row["EndStation"] = 1500.0; row["EndRegion"] = 1;
        foreach (string pad in new[] { "Pad1", "Pad2", "Pad3", "Pad4" }) { row[pad + "Name"] = ""; row[pad] = 0.0; }
        row["Base"] = 1.0; row["Subgrade"] = 1.0; row["Undercut"] = 2.0;
        sections.Rows.Add(row);
        embankment.PlotFilename = Path.Combine(folder, "ers.txt");

        embankment.GeneratePlotFile(false);
        // The blank thickness gives one error that names the plot file.
        Assert.Equal("Error Generating Output File: " + embankment.PlotFilename + ".", driver.Messages.Single());
        row["Surface"] = 0.5;
        embankment.GeneratePlotFile(false);
        // The second run adds no message.
        Assert.Single(driver.Messages);
        // With no cells or runs in this test, only the section's E line is written.
        Assert.StartsWith("E 123456", File.ReadAllLines(embankment.PlotFilename).Single());
    }

    [Fact]
    public void Host_messages_open_nothing_without_their_dialog_and_exit_closes_the_program()
    {
        Start(null);
        var messages = Messages();
        // Each message, even an unknown one, returns "" when its dialog is not open.
        Assert.Equal("", messages.RunMessage("SystemEvent_NewDesignFile"));
        Assert.Equal("", messages.RunMessage("?CMBATCH-STARTUP"));
        Assert.Equal("", messages.RunMessage("NoSuchMessage:x"));
        Assert.Equal("", messages.RunMessage("DigitizerCMD:CloseApplication"));
        // The close message hides or disposes the Digitizer.
        Assert.True(app.Digitizer.IsDisposed || !app.Digitizer.Visible);

        Call(app.MainForm, "mnuHelpAbout_Click", null, EventArgs.Empty);
        var about = Assert.IsType<AboutDialog>(app.ModalForm);
        // The About dialog shows the full version as the text of one of its controls.
        Assert.Contains(APP.Versioning.VersionInformation.FullVersion, about.Controls.Cast<Control>().Select(c => c.Text));

        // The return value is not checked; only the disposal of the main form is.
        messages.RunMessage("ExitApplication");
        Assert.True(app.MainForm.IsDisposed);
    }
}
