/*
 * Tests the MicroStation form of the same add-in, loaded through the host's key-ins. The
 * constructor resets the static host state, creates a design file in a fresh folder and loads the
 * add-in. Each test then reaches the form through the add-in's private static s_current field and
 * calls its click handlers with ModalDriver. Dispose unloads the add-in only while a form is
 * current, then resets the host and deletes the folder. Parallel runs are turned off for the whole
 * assembly, so tests never share the static host state or Application.OpenForms at the same time.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using TRNSport_Microstation;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// The pay-item summary add-in loaded through ustation.exe's mdl load: its main form, the estimate file's Browse and the
// Load Summary checks.
public class MainFormTests : IDisposable
{
    /// <summary>
    /// The same DLL the AutoCAD tests load with NETLOAD.
    /// </summary>
    private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.TRNSport.dll");

    /// <summary>
    /// xUnit makes a new instance for each test, so each test gets its own folder.
    /// </summary>
    private readonly string dir = Path.Combine(Path.GetTempPath(), "trnsport-" + Guid.NewGuid().ToString("N"));

    public MainFormTests()
    {
        // Resets first, so nothing left by an earlier test carries into this one.
        Ustation.Ustation.Reset();
        Directory.CreateDirectory(dir);
        // Run takes the key-ins in order: the design file exists before the add-in loads into it.
        Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "summary.dgn") + "\"", "mdl load \"" + AddIn + "\"");
    }

    public void Dispose()
    {
        // Current is null when no form is open, and then no unload is keyed in.
        if (Current != null)
            HostRuntime.Keyin("mdl unload Peltelin.TRNSport");
        Ustation.Ustation.Reset();
        Directory.Delete(dir, true);
    }

    private static MainForm Current
    {
        // GetValue(null) reads the static field; if the field is missing, GetField returns null
        // and this line throws a NullReferenceException.
        get { return (MainForm)typeof(MainForm).GetField("s_current", System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic).GetValue(null); }
    }

    private static string Estimate(string counties, string financialNumbers)
    {
        // Written to the system temp folder, not to dir, so each caller deletes it in its own
        // finally.
        string path = Path.Combine(Path.GetTempPath(), "trnsport-" + Guid.NewGuid().ToString("N") + ".xml");
        // The file has only a header, with no pay items, which is all the Browse checks read.
        File.WriteAllText(path, "<ItemsQuantityDataSet><HeaderInfo><CNTY1>" + counties + "</CNTY1><PCN>" + financialNumbers +
            "</PCN></HeaderInfo></ItemsQuantityDataSet>");
        return path;
    }

    [Fact]
    public void Load_shows_the_main_form_with_the_settings_beside_the_add_in()
    {
        MainForm form = Current;
        Assert.True(form.Visible);
        // Settings are loaded when the add-in loads; the test name places their file beside the
        // add-in.
        Assert.Contains("ST. JOHNS", MainForm.Settings.CountyList);
        Assert.Equal("SUMMARY", MainForm.Settings.cell_name);
    }

    [Fact]
    public void Browse_reads_the_estimate_counties_known_to_the_settings_and_the_financial_number()
    {
        // Example: "St Johns, Nowhere" lists two counties; only the settings' "ST. JOHNS" is
        // expected back, despite the different case and the missing period, and "Nowhere" is
        // dropped.
        string file = Estimate("St Johns, Nowhere", "21234515201");
        try
        {
            using (var driver = new ModalDriver().OnFileDialog(d => file))
                ModalDriver.Call(Current, "btninputbrowse_Click", null, EventArgs.Empty);
            ComboBox counties = ModalDriver.Field<ComboBox>(Current, "cboCounty");
            // The items are copied through an ArrayList so that they compare as a plain array.
            Assert.Equal(new object[] { "ST. JOHNS" }, new System.Collections.ArrayList(counties.Items).ToArray());
            Assert.Equal("ST. JOHNS", counties.Text);
            Assert.Equal(file, ModalDriver.Field<TextBox>(Current, "txtinputfile").Text);
            Assert.Equal("SUMMARY OF PAY ITEMS", ModalDriver.Field<TextBox>(Current, "txtSheetTitle1").Text);
            // Only checked for being non-empty; the exact text is not pinned.
            Assert.NotEqual("", ModalDriver.Field<ComboBox>(Current, "cboFinancialNumber").Text);
        }
        finally { File.Delete(file); }
    }

    [Fact]
    public void Browse_refuses_an_estimate_without_a_county()
    {
        // CNTY1 is empty, so the header names no county.
        string file = Estimate("", "21234515201");
        try
        {
            using (var driver = new ModalDriver().OnFileDialog(d => file))
            {
                ModalDriver.Call(Current, "btninputbrowse_Click", null, EventArgs.Empty);
                Assert.Contains("Selected XML document has no County specified.", driver.Messages);
            }
            // The refused file's path is not kept in the input box.
            Assert.Equal("", ModalDriver.Field<TextBox>(Current, "txtinputfile").Text);
        }
        finally { File.Delete(file); }
    }

    [Fact]
    public void Load_Summary_without_an_estimate_file_says_so_and_draws_nothing()
    {
        using (var driver = new ModalDriver())
        {
            ModalDriver.Call(Current, "btnLoadSummary_Click", null, EventArgs.Empty);
            // The MicroStation form's text differs from the AutoCAD form's "Input XML file not
            // selected."
            Assert.Contains("XML file not selected.", driver.Messages);
        }
        // The form must still be enabled after the refused load.
        Assert.True(Current.Enabled);
    }

    [Fact]
    public void Load_Summary_draws_the_estimates_pay_items_into_the_design_file()
    {
        // Kept in dir, so Dispose removes it.
        string file = Path.Combine(dir, "estimate.xml");
        AutoCADFormTests.WriteEstimate(file);
        using (new ModalDriver().OnFileDialog(d => file))
            ModalDriver.Call(Current, "btninputbrowse_Click", null, EventArgs.Empty);
        using (var driver = new ModalDriver())
        {
            ModalDriver.Call(Current, "btnLoadSummary_Click", null, EventArgs.Empty);
            Assert.Equal(new[] { "Finished loading Pay Items" }, driver.Messages);
        }
        // The lines of each text node are joined into one string, so a node matches AssertDrawn's
        // exact values just as an MText does.
        var texts = HostRuntime.ActiveModel.Elements.Where(e => e.Type == "TextNode").Select(e => TextData.Join(TextData.Lines(e))).ToList();
        AutoCADFormTests.AssertDrawn(texts);
    }

    [Fact]
    public void Load_Summary_keeps_each_non_participating_quantity_of_a_pay_item_line()
    {
        string file = Path.Combine(dir, "estimate.xml");
        string node = "<ReportInfo><CSECNUM>01</CSECNUM><SECTITLE>ROADWAY</SECTITLE><IPLINENO>1</IPLINENO><EIITEM>0101  1</EIITEM>" +
            "<IDESCR>MOBILIZATION</IDESCR><IUNITS>LS</IUNITS><QTYNONPART>{0}</QTYNONPART><PCN>43210915201</PCN></ReportInfo>";
        File.WriteAllText(file, "<ItemsQuantityDataSet><HeaderInfo><CNTY1>PUTNAM</CNTY1><PCN>43210915201</PCN><CONTID>E2X01</CONTID>" +
            "<MANDIST>2</MANDIST><PSECTION>76010</PSECTION><REPORTTITLE>Summary of Pay Items</REPORTTITLE><SYSDATE>2026-12-15 09:30:00</SYSDATE></HeaderInfo>" +
            string.Format(node, "4") + string.Format(node, "6") + "</ItemsQuantityDataSet>");
        using (new ModalDriver().OnFileDialog(d => file))
            ModalDriver.Call(Current, "btninputbrowse_Click", null, EventArgs.Empty);
        using (new ModalDriver())
            ModalDriver.Call(Current, "btnLoadSummary_Click", null, EventArgs.Empty);
        var texts = HostRuntime.ActiveModel.Elements.Where(e => e.Type == "TextNode").Select(e => TextData.Join(TextData.Lines(e))).ToList();
        // Both quantities are kept in one text node: "4" and "6", each followed by " N", one per
        // line.
        Assert.Contains("4 N\n6 N", texts);
    }
}
