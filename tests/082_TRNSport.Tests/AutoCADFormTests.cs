/*
 * Runs a scripted AutoCAD session that loads the plugin and starts its command, then checks the
 * form the command opens. Each test gives AcadSession a newline-separated command script and runs
 * it. It then finds the MainForm among Application.OpenForms and calls the form's private click
 * handlers through ModalDriver, which records each message shown while the driver is in scope. The
 * second test saves the drawing into a temporary folder first, then reads back the MText contents
 * of model space. WriteEstimate and AssertDrawn are shared with the MicroStation tests, so both
 * hosts are checked against one estimate and one list of expected texts.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.AutoCAD.DatabaseServices;
using Xunit;

// The AutoCAD side: NETLOAD and the TRNSPORT command through acad.exe's dispatch, on a new drawing.
public class AutoCADFormTests
{
    /// <summary>
    /// Resolved against the test assembly's base directory; the NETLOAD line quotes it, so a path
    /// with spaces reaches the command as one argument.
    /// </summary>
    private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.TRNSport.dll");

    [Fact]
    public void The_command_shows_the_form_listing_the_drawings_paper_space_layouts()
    {
        var output = new StringWriter();
        // The commands run in script order: NEW gives a drawing before NETLOAD, and TRNSPORT comes
        // only after the plugin is loaded. The writer collects the session's text for the failure
        // message below.
        var session = new AcadSession(new StringReader("NEW\nNETLOAD \"" + Plugin + "\"\nTRNSPORT"), output);
        session.Run();
        // SingleOrDefault gives null when the command opened no form and throws when two are open.
        TRNSport_AutoCAD.MainForm form = Application.OpenForms.OfType<TRNSport_AutoCAD.MainForm>().SingleOrDefault();
        try
        {
            // The session transcript is the assertion message, so a missing form shows what the
            // session printed.
            Assert.True(form != null, output.ToString());
            Assert.Equal("PELTELIN TRNS*port 2.01.00", form.Text);
            ComboBox layouts = Ustation.ModalDriver.Field<ComboBox>(form, "cboLayouts");
            // Items is a non-generic collection, hence the Cast; the list must be exactly the one
            // entry "Layout1".
            Assert.Equal(new object[] { "Layout1" }, layouts.Items.Cast<object>().ToArray());

            using (var driver = new Ustation.ModalDriver())
            {
                // With no input file browsed yet, the handler must only report that, and the
                // driver records the text.
                Ustation.ModalDriver.Call(form, "btnLoadSummary_Click", null, EventArgs.Empty);
                Assert.Contains("Input XML file not selected.", driver.Messages);
            }
        }
        finally
        {
            // The null check covers a failed first assertion; the session is quit only after the
            // form is gone.
            form?.Dispose();
            session.Quit();
        }
    }

    [Fact]
    public void Load_Summary_in_a_drawing_saved_to_a_file_loads_the_estimates_pay_items()
    {
        // Guid format "N" gives 32 hex digits without dashes, so each run gets its own folder.
        string dir = Path.Combine(Path.GetTempPath(), "trnsport-" + Guid.NewGuid().ToString("N")), estimate = Path.Combine(dir, "estimate.xml");
        Directory.CreateDirectory(dir);
        WriteEstimate(estimate);
        // SAVEAS runs before NETLOAD, so the drawing already has a file in dir when TRNSPORT
        // starts; the transcript is discarded.
        var session = new AcadSession(new StringReader("NEW\nSAVEAS \"" + Path.Combine(dir, "plan.dwg") + "\"\nNETLOAD \"" + Plugin + "\"\nTRNSPORT"), new StringWriter());
        session.Run();
        // Single, unlike the first test, throws at once if no form or more than one form is open.
        TRNSport_AutoCAD.MainForm form = Application.OpenForms.OfType<TRNSport_AutoCAD.MainForm>().Single();
        try
        {
            using (new Ustation.ModalDriver().OnFileDialog(d => estimate))
                Ustation.ModalDriver.Call(form, "btninputbrowse_Click", null, EventArgs.Empty);
            // Unchecked before the load, so Load Summary runs without the label-sheet option.
            Ustation.ModalDriver.Field<CheckBox>(form, "chkLabelSheet").Checked = false;
            using (var driver = new Ustation.ModalDriver())
            {
                Ustation.ModalDriver.Call(form, "btnLoadSummary_Click", null, EventArgs.Empty);
                // Equal rather than Contains: the load must show exactly this one message and
                // nothing else.
                Assert.Equal(new[] { "Finished loading Pay Items" }, driver.Messages);
            }
            var db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                // Iterating a BlockTableRecord yields ObjectIds; every entity is opened, and only
                // MText contents are kept.
                var texts = ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<MText>().Select(t => t.Contents).ToList();
                AssertDrawn(texts);
            }
        }
        finally
        {
            form.Dispose();
            session.Quit();
            // The folder holds the saved drawing, so it is deleted only after the session has
            // quit.
            Directory.Delete(dir, true);
        }
    }

    // An estimate of PUTNAM with two pay items, each with its total line; the MicroStation form's test loads it too.
    internal static void WriteEstimate(string path)
    {
        // The header gives the county PUTNAM; each Item call adds a pay-item node and its total
        // node.
        File.WriteAllText(path, "<ItemsQuantityDataSet><HeaderInfo><CNTY1>PUTNAM</CNTY1><PCN>43210915201</PCN><CONTID>E2X01</CONTID>" +
            "<MANDIST>2</MANDIST><PSECTION>76010</PSECTION><REPORTTITLE>Summary of Pay Items</REPORTTITLE><SYSDATE>2026-12-15 09:30:00</SYSDATE></HeaderInfo>" +
            Item("1", "0101  1", "MOBILIZATION", "LS", "1") + Item("2", "0536  1 1", "GUARDRAIL ROADWAY", "LF", "125.5") + "</ItemsQuantityDataSet>");
    }

    // The estimate's county, and each pay item's number, description, unit and quantity, among the texts drawn.
    internal static void AssertDrawn(System.Collections.Generic.List<string> texts)
    {
        // The county is matched as a substring of any text, while the item values below must equal
        // a whole text.
        Assert.Contains(texts, t => t.Contains("PUTNAM"));
        foreach (string value in new[] { "0101  1", "MOBILIZATION", "LS", "0536  1 1", "GUARDRAIL ROADWAY", "LF", "125.5" })
            Assert.Contains(value, texts);
        // The quantity and its total line.
        Assert.Equal(2, texts.Count(t => t == "125.5"));
    }

    // A pay item of section 01: its line, then its total line.
    private static string Item(string line, string item, string description, string unit, string quantity)
    {
        // Both nodes of a pay item share this section and line key; for example, Item("2", ...,
        // "125.5") gives one node with QTYPART 125.5 and one with QTYSUM 125.5, which is why
        // AssertDrawn expects "125.5" twice.
        string key = "<CSECNUM>01</CSECNUM><SECTITLE>ROADWAY</SECTITLE><IPLINENO>" + line + "</IPLINENO>";
        return "<ReportInfo>" + key + "<EIITEM>" + item + "</EIITEM><IDESCR>" + description + "</IDESCR><IUNITS>" + unit +
            "</IUNITS><QTYPART>" + quantity + "</QTYPART><PCN>43210915201</PCN></ReportInfo><ReportInfo>" + key + "<QTYSUM>" + quantity + "</QTYSUM></ReportInfo>";
    }
}
