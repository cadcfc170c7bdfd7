using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Xunit;

// The AutoCAD side: NETLOAD and the TRNSPORT command through acad.exe's dispatch, on a new drawing.
public class AutoCADFormTests
{
    private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.TRNSport.dll");

    [Fact]
    public void The_command_shows_the_form_listing_the_drawings_paper_space_layouts()
    {
        var output = new StringWriter();
        var session = new AcadSession(new StringReader("NEW\nNETLOAD \"" + Plugin + "\"\nTRNSPORT"), output);
        session.Run();
        TRNSport_AutoCAD.MainForm form = Application.OpenForms.OfType<TRNSport_AutoCAD.MainForm>().SingleOrDefault();
        try
        {
            Assert.True(form != null, output.ToString());
            Assert.Equal("PELTELIN TRNS*port 2.01.00", form.Text);
            ComboBox layouts = Ustation.ModalDriver.Field<ComboBox>(form, "cboLayouts");
            Assert.Equal(new object[] { "Layout1" }, layouts.Items.Cast<object>().ToArray());

            using (var driver = new Ustation.ModalDriver())
            {
                Ustation.ModalDriver.Call(form, "btnLoadSummary_Click", null, EventArgs.Empty);
                Assert.Contains("Input XML file not selected.", driver.Messages);
            }
        }
        finally
        {
            form?.Dispose();
            session.Quit();
        }
    }

    [Fact]
    public void Load_Summary_in_a_drawing_saved_to_a_file_loads_the_estimates_pay_items()
    {
        string dir = Path.Combine(Path.GetTempPath(), "trnsport-" + Guid.NewGuid().ToString("N")), estimate = Path.Combine(dir, "estimate.xml");
        Directory.CreateDirectory(dir);
        File.WriteAllText(estimate, "<ItemsQuantityDataSet><HeaderInfo><CNTY1>St Johns</CNTY1><PCN>21234515201</PCN></HeaderInfo></ItemsQuantityDataSet>");
        var session = new AcadSession(new StringReader("NEW\nSAVEAS \"" + Path.Combine(dir, "plan.dwg") + "\"\nNETLOAD \"" + Plugin + "\"\nTRNSPORT"), new StringWriter());
        session.Run();
        TRNSport_AutoCAD.MainForm form = Application.OpenForms.OfType<TRNSport_AutoCAD.MainForm>().Single();
        try
        {
            using (new Ustation.ModalDriver().OnFileDialog(d => estimate))
                Ustation.ModalDriver.Call(form, "btninputbrowse_Click", null, EventArgs.Empty);
            Ustation.ModalDriver.Field<CheckBox>(form, "chkLabelSheet").Checked = false;
            using (var driver = new Ustation.ModalDriver())
            {
                Ustation.ModalDriver.Call(form, "btnLoadSummary_Click", null, EventArgs.Empty);
                Assert.Equal(new[] { "Finished loading Pay Items" }, driver.Messages);
            }
        }
        finally
        {
            form.Dispose();
            session.Quit();
            Directory.Delete(dir, true);
        }
    }
}
