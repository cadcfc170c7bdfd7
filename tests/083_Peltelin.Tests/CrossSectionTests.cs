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
    private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
    private readonly string folder = Path.Combine(Path.GetTempPath(), "xs-" + Guid.NewGuid().ToString("N"));
    private readonly Ustation.ModalDriver driver = new Ustation.ModalDriver();
    private ApplicationStartupForm startup;
    private Peltelin.Application app;

    public CrossSectionTests()
    {
        Directory.CreateDirectory(folder);
        // Application.ShowMessageBox's box: its text is kept and it is answered OK.
        driver.On<Peltelin.Dialogs.MessageBoxEx.MessageBoxEx>(box =>
        {
            driver.Messages.Add(box.Text);
            box.Close("OK");
        });
    }

    public void Dispose()
    {
        foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
        {
            if (form.GetType().Assembly != typeof(Peltelin.Application).Assembly) continue;
            if (form is Main main) main.AllowClose = true;
            form.Dispose();
        }
        app?.MainForm?.Dispose();
        startup?.Dispose();
        driver.Dispose();
        try { Directory.Delete(folder, true); } catch { }
    }

    private static object Call(object target, string method, params object[] args)
        => target.GetType().GetMethod(method, Any).Invoke(target, args);

    private Peltelin.Application Start(string landxml_answer)
    {
        driver.OnFileDialog(d => landxml_answer);
        startup = new ApplicationStartupForm(new string[0]);
        app = new Peltelin.Application(startup);
        return app;
    }

    private ApplicationMessages Messages()
    {
        var messages = (ApplicationMessages)FormatterServices.GetUninitializedObject(typeof(ApplicationMessages));
        messages.App = app;
        return messages;
    }

    private string LandXml(string cross_sections)
    {
        string path = Path.Combine(folder, "sections.xml");
        File.WriteAllText(path, "<?xml version=\"1.0\"?><LandXML xmlns=\"http://www.landxml.org/schema/LandXML-1.2\"><Alignments>"
            + "<Alignment name=\"CL\"><CrossSects>" + cross_sections + "</CrossSects></Alignment></Alignments></LandXML>");
        return path;
    }

    [Fact]
    public void Start_without_a_host_converts_the_chosen_landxml_cross_sections_to_gen_and_closes()
    {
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
        Assert.True(startup.IsDisposed || !startup.Visible);
    }

    [Fact]
    public void Program_started_without_arguments_asks_for_the_landxml_file_converts_it_and_ends()
    {
        string landxml = LandXml("<CrossSect sta=\"1000\"><CrossSectSurf name=\"Ground_EX\"><PntList2D>-50 9 50 9.5</PntList2D></CrossSectSurf></CrossSect>");
        driver.OnFileDialog(d => landxml);
        bool ended = true;
        // The program's Main as its start runs it, ended here if it has not ended by itself after 20 s.
        using (var guard = new Timer { Interval = 20000, Enabled = true })
        {
            guard.Tick += (s, e) => { ended = false; System.Windows.Forms.Application.ExitThread(); };
            typeof(ApplicationStartupForm).GetMethod("Main", Any).Invoke(null, new object[] { new string[0] });
        }
        Assert.True(ended);
        Assert.True(File.Exists(Path.ChangeExtension(landxml, ".gen")));
    }

    [Fact]
    public void Conversion_refuses_a_file_without_cross_sections_or_with_an_odd_point_list()
    {
        string landxml = LandXml("");
        Start(landxml);
        Assert.Equal(new[] { "No cross sections in the LandXML file: " + landxml }, driver.Messages);

        LandXml("<CrossSect sta=\"1000\"><CrossSectSurf name=\"Ground_EX\"><PntList2D>-50 10.5 0</PntList2D></CrossSectSurf></CrossSect>");
        app.Digitizer.ConvertLandXMLtoGEN();
        Assert.Equal("Invalid point list at station 1000, surface Ground_EX.", driver.Messages.Last());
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
        Assert.Equal(2, app.XsRatioValue);
        Assert.Equal(150.0, app.XsBufferAboveElev);
        var types = (System.Collections.ArrayList)drainage.GetType().GetField("PipeTypeList", Any).GetValue(drainage);
        Assert.Equal(new[] { "Round Concrete Pipe", "Elliptical Concrete Pipe" },
            types.Cast<Peltelin.XS.Methods.Drainage.PipeType>().Select(t => t.DisplayValue));

        Call(drainage, "mnuRatio_Click", null, EventArgs.Empty);
        var ratio = Assert.IsType<XsRatioDialog>(app.ModalForm);
        ratio.txtRatio.Text = "0";
        ratio.btnOK.PerformClick();
        Assert.Equal("The ratio must be a whole number of 1 or more.", driver.Messages.Single());
        ratio.txtRatio.Text = "5";
        ratio.btnOK.PerformClick();
        Assert.Equal(5, app.XsRatioValue);
        Assert.Null(app.ModalForm);

        Call(drainage, "mnuSettingsSearchAreaBuffer_Click", null, EventArgs.Empty);
        var buffer = Assert.IsType<SearchAreaBufferDialog>(app.ModalForm);
        buffer.txtAbove.Text = "200";
        buffer.txtBelow.Text = "60.5";
        buffer.btnOK.PerformClick();
        Assert.Equal(200.0, app.XsBufferAboveElev);
        Assert.Equal(60.5, app.XsBufferBelowElev);

        // The host closing the dialog (DrainageCMD:CloseApplication).
        Assert.Equal("", Messages().RunMessage("DrainageCMD:CloseApplication"));
        Assert.True(drainage.IsDisposed || !drainage.Visible);
    }

    [Fact]
    public void Earthwork_report_writes_its_typical_sections_into_the_plot_file()
    {
        Start(null);
        Call(app.MainForm, "mnuReportsERSEarthwork_Click", null, EventArgs.Empty);
        Embankment embankment = app.Embankment;
        Assert.True(embankment.Visible);
        DataTable sections = app.XsDataSet.Tables["EmbankmentTypicalSectionData"];
        DataRow row = sections.NewRow();
        row["FinNo"] = "123456-1-52-01"; row["Location"] = "SR 60"; row["Alignment"] = "CL";
        row["BeginStation"] = 1000.0; row["BeginRegion"] = 1; row["EndStation"] = 1500.0; row["EndRegion"] = 1;
        row["LimitType"] = "ROAD"; row["Surface"] = 0.5; row["Base"] = 1.0; row["Subgrade"] = 1.0; row["Undercut"] = 2.0;
        row["Pad1Name"] = "Shoulder Pad"; row["Pad1"] = 0.25;
        foreach (string pad in new[] { "Pad2", "Pad3", "Pad4" }) { row[pad + "Name"] = ""; row[pad] = 0.0; }
        sections.Rows.Add(row);
        // Cells of the alignment in and past the section's stations, and the density log run at the first.
        DataTable cells = app.XsDataSet.Tables["XSCells"];
        DataRow inside = cells.Rows.Add(null, "", "", "CL", 1, 1200.0);
        cells.Rows.Add(null, "", "", "CL", 1, 1800.0);
        DataRow run = app.XsDataSet.Tables["EmbankmentDensityLogRuns"].NewRow();
        run["XSCell_ID"] = inside["ID"]; run["EmbankmentSection_ID"] = row["ID"]; run["Proposed"] = 12.5; run["Existing"] = 10.25;
        app.XsDataSet.Tables["EmbankmentDensityLogRuns"].Rows.Add(run);

        embankment.PlotFilename = Path.Combine(folder, "ers.txt");
        embankment.GeneratePlotFile(false);
        Assert.Empty(driver.Messages);
        string[] lines = File.ReadAllLines(embankment.PlotFilename);
        Assert.Equal(3, lines.Length);
        Assert.StartsWith("E 123456", lines[0]);
        Assert.Contains(".500", lines[0]);
        Assert.Contains("SP", lines[0]);
        Assert.StartsWith("L 1", lines[1]);
        Assert.EndsWith("12.500", lines[1]);
        Assert.StartsWith("L 2", lines[2]);
        Assert.EndsWith("10.250", lines[2]);

        Assert.Equal("", Messages().RunMessage("EmbankmentCMD:CloseApplication"));
        Assert.Null(app.Embankment);
    }

    [Fact]
    public void Host_messages_open_nothing_without_their_dialog_and_exit_closes_the_program()
    {
        Start(null);
        var messages = Messages();
        Assert.Equal("", messages.RunMessage("SystemEvent_NewDesignFile"));
        Assert.Equal("", messages.RunMessage("?CMBATCH-STARTUP"));
        Assert.Equal("", messages.RunMessage("NoSuchMessage:x"));
        Assert.Equal("", messages.RunMessage("DigitizerCMD:CloseApplication"));
        Assert.True(app.Digitizer.IsDisposed || !app.Digitizer.Visible);

        Call(app.MainForm, "mnuHelpAbout_Click", null, EventArgs.Empty);
        var about = Assert.IsType<AboutDialog>(app.ModalForm);
        Assert.Contains(APP.Versioning.VersionInformation.FullVersion, about.Controls.Cast<Control>().Select(c => c.Text));

        messages.RunMessage("ExitApplication");
        Assert.True(app.MainForm.IsDisposed);
    }
}
