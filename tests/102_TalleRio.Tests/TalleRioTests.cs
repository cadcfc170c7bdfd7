/*
 * A class fixture is created once for the test class. It writes a registry value, installs the
 * shipped ribbon XML, images and help page under the names the tests expect, and opens a scripted
 * session. The session reads prompt answers from a queue and writes its text to a shared writer.
 * The fixture then runs NEW and NETLOAD on this test assembly. The tests inspect the ribbon tab
 * with a fixed id, and they run the load and remove commands, a button click and the XML loader.
 * Each test's Dispose restores the shipped XML and rebuilds the tab if it is gone, so the next
 * test starts with one tab.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using Autodesk.Windows;
using Microsoft.Win32;
using TalleRio.Data_Classes;
using TalleRio.Data_Loaders;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace TalleRio.Tests
{
    /// <summary>One acad session: the plug-in loads once, its ribbon tab built by Initialize from ElviRio.xml installed
    /// beside it (under the literal backslash names the code asks for: Mono keeps backslashes in file names).</summary>
    public class AcadFixture : IDisposable
    {
        /// <summary>
        /// The trailing slash is trimmed so that joins such as Bin + "\\ElviRio.xml" do not get a
        /// doubled separator.
        /// </summary>
        public static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/');
        public readonly Queue<string> Input = new Queue<string>();
        public readonly StringWriter Output = new StringWriter();
        public readonly AcadSession Session;

        public AcadFixture()
        {
            // Dispose removes this key with DeleteSubKeyTree; the false argument there means a
            // missing key does not throw.
            using (var k = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\PELTELIN2027.C3D")) k.SetValue("PELTELIN2027.C3D.LOCAL", @"C:\PELTELIN");
            InstallXml(File.ReadAllText(Path.Combine(Bin, "TalleRio", "ElviRio.xml")));
            // The images are read through a file URI, which turns the backslashes into folders.
            foreach (var f in new[] { "Images/Tool16.png", "Images/Tool32.png" })
            {
                Directory.CreateDirectory(Path.Combine(Bin, "Images"));
                File.Copy(Path.Combine(Bin, "TalleRio", f), Path.Combine(Bin, f), true);
            }
            Directory.CreateDirectory(Path.Combine(Bin, "Help"));
            File.Copy(Path.Combine(Bin, "TalleRio", "Help", "Tools.html"), Bin + "\\Help\\Tools.html", true);
            // The prompt reader returns the next queued answer, or null once Input is empty.
            Session = new AcadSession(() => Input.Count > 0 ? Input.Dequeue() : null, Output);
            Session.Execute("NEW");
            Session.Execute("NETLOAD " + typeof(AcadFixture).Assembly.Location);
        }

        /// <summary>
        /// The name holds a literal backslash after Bin, not a folder separator.
        /// </summary>
        public static void InstallXml(string xml) => File.WriteAllText(Bin + "\\ElviRio.xml", xml);

        public void Dispose() => Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\PELTELIN\PELTELIN2027.C3D", false);
    }

    public class TalleRioTests : IClassFixture<AcadFixture>, IDisposable
    {
        private readonly AcadFixture fx;
        public TalleRioTests(AcadFixture fixture) { fx = fixture; }

        /// <summary>
        /// MissingImage_IsReportedAndTheTabIsStillBuilt installs a changed XML, so the shipped copy
        /// is written back here. A test that leaves the tab removed gets it rebuilt.
        /// </summary>
        public void Dispose()
        {
            AcadFixture.InstallXml(File.ReadAllText(Path.Combine(AcadFixture.Bin, "TalleRio", "ElviRio.xml")));
            if (!Tabs().Any()) fx.Session.Execute("TalleRio");
        }

        /// <summary>
        /// The tab is found by its id, so Single and Empty checks also catch a duplicate tab or a
        /// missing one.
        /// </summary>
        private static IEnumerable<RibbonTab> Tabs() => ComponentManager.Ribbon.Tabs.Where(t => t.Id == "PELTELIN_RIBBON_TAB_ID");

        /// <summary>
        /// Collects buttons placed directly in the panel source and buttons one level down inside
        /// flow panels. Items of other kinds, such as the panel break, are skipped. For the shipped
        /// XML this is 1 direct button, plus 2 in the first flow panel, plus 1 in the second, which
        /// gives the 4 checked after a failed image.
        /// </summary>
        private static RibbonButton[] Buttons(RibbonTab tab)
        {
            var items = tab.Panels.Single().Source.Items;
            return items.OfType<RibbonButton>().Concat(items.OfType<RibbonFlowPanel>().SelectMany(f => f.Items.OfType<RibbonButton>())).ToArray();
        }

        [Fact]
        public void Initialize_BuildsTheTabFromTheXml()
        {
            var tab = Tabs().Single();
            Assert.Equal("PELTELIN", tab.Title);
            var source = tab.Panels.Single().Source;
            Assert.Equal("Drafting", source.Title);
            Assert.Equal(new[] { typeof(RibbonButton), typeof(RibbonFlowPanel), typeof(RibbonPanelBreak), typeof(RibbonFlowPanel) }, source.Items.Select(i => i.GetType()));

            var line = (RibbonButton)source.Items[0];
            Assert.Equal("LINE ", line.CommandParameter);
            Assert.Equal(RibbonItemSize.Large, line.Size);
            Assert.Equal(System.Windows.Controls.Orientation.Vertical, line.Orientation);
            // The expected help path is Bin joined by a backslash, the same literal name the
            // fixture copied Tools.html to.
            Assert.Equal(AcadFixture.Bin + @"\Help\Tools.html", line.HelpSource.OriginalString);
            Assert.NotEmpty(((System.Windows.Media.Imaging.BitmapImage)line.LargeImage).Bytes);
            var tip = (RibbonToolTip)line.ToolTip;
            Assert.Equal(new object[] { "Line", "LINE", "Draws a line.", true }, new object[] { tip.Title, tip.Command, tip.Content, tip.IsHelpEnabled });

            var main = ((RibbonFlowPanel)source.Items[1]).Items.Cast<RibbonButton>().ToArray();
            // In C# source each \\\\ becomes two backslashes, so the command text holds doubled
            // backslashes inside its quoted path.
            Assert.Equal("(startapp \"C:\\\\PELTELIN\\\\APPS\\\\CreateFile\\\\CreateFile.exe\") ", main[0].CommandParameter);
            Assert.Equal("Browser \"https://www.example.com/standards\" ", main[1].CommandParameter);
            Assert.Equal("https://www.example.com/help", main[1].HelpSource.OriginalString);
            Assert.Equal("LAYER ", ((RibbonFlowPanel)source.Items[3]).Items.Cast<RibbonButton>().Single().CommandParameter);
        }

        [Fact]
        public void TalleRio_AddsTheTabOnce_RemoveTalleRioTakesItAway()
        {
            // The fixture has already built the tab, so running the command again must not add a
            // second one.
            fx.Session.Execute("TalleRio");
            Assert.Single(Tabs());

            fx.Session.Execute("RemoveTalleRio");
            Assert.Empty(Tabs());

            fx.Session.Execute("TalleRio");
            Assert.Single(Tabs());
        }

        [Fact]
        public void RibbonButtonClick_CancelsAndRunsTheButtonsCommand()
        {
            var layers = Buttons(Tabs().Single()).Single(b => b.Text == "Layers");
            // LAYER's prompts take the two queued answers in order. The check on CLAYER shows that
            // the layer "Ribbon" ended up current.
            fx.Input.Enqueue("Make");
            fx.Input.Enqueue("Ribbon");
            // Recording the output length lets the assertion look only at text written after the
            // click.
            int before = fx.Output.ToString().Length;

            layers.PerformClick();
            // An empty Execute lets the session run the command that the click left for it.
            fx.Session.Execute("");

            Assert.Contains("Command: LAYER", fx.Output.ToString().Substring(before));
            Assert.Equal("Ribbon", Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CLAYER"));
        }

        [Fact]
        public void MissingImage_IsReportedAndTheTabIsStillBuilt()
        {
            // Every occurrence of the Tool16 image element is changed to a file that does not
            // exist.
            var xml = File.ReadAllText(Path.Combine(AcadFixture.Bin, "TalleRio", "ElviRio.xml")).Replace("<Image>Tool16.png</Image>", "<Image>Missing.png</Image>");
            AcadFixture.InstallXml(xml);
            // The tab is removed first so that the next TalleRio call builds it again from the
            // changed XML.
            fx.Session.Execute("RemoveTalleRio");
            using (var driver = new ModalDriver())
            {
                fx.Session.Execute("TalleRio");
                // The expected count is two failure messages, yet all four buttons are still made.
                Assert.Equal(2, driver.Messages.Count);
                Assert.All(driver.Messages, m => Assert.StartsWith("Unable to convert image file to BitMap format.", m));
            }
            Assert.Equal(4, Buttons(Tabs().Single()).Length);
        }

        [Fact]
        public void XmlLoader_WritesAndReadsTheTabData_AMissingFileThrows()
        {
            // A unique temp name keeps this file apart from other runs; the finally block deletes
            // it.
            string file = Path.Combine(Path.GetTempPath(), "elvirio-" + Guid.NewGuid().ToString("N") + ".xml");
            var data = new RibbonTabData("ID1", "Tab", true);
            var panel = new RibbonPanelSourceData { Title = "P1" };
            panel.RibbonFlowPanelData.RibbonButtonDataList.Add(new ButtonData { Text = "B1", CommandParameter = "LINE", ToolTipData = new ToolTipData { Title = "T" } });
            data.RibbonPanelData.RibbonPanelSourceDataList.Add(panel);
            try
            {
                ElviRioXMLLoader.SerializeElviRioXMLFile(data, file);
                var back = ElviRioXMLLoader.DeserializeElviRioXMLFile(file, FileAccess.Read);

                Assert.Equal(new object[] { "ID1", "Tab", true }, new object[] { back.Id, back.Title, back.AllowTearOffContextualPanels });
                var b = back.RibbonPanelData.RibbonPanelSourceDataList.Single().RibbonFlowPanelData.RibbonButtonDataList.Single();
                Assert.Equal(new[] { "B1", "LINE", "T" }, new[] { b.Text, b.CommandParameter, b.ToolTipData.Title });
                // The row panel list was never filled, and it reads back as empty rather than
                // null.
                Assert.Empty(back.RibbonPanelData.RibbonPanelSourceDataList.Single().RibbonRowPanelData.RibbonButtonDataList);
            }
            finally { File.Delete(file); }
            // The finally block has deleted the file, so reading it again throws
            // FileNotFoundException.
            Assert.Throws<FileNotFoundException>(() => ElviRioXMLLoader.DeserializeElviRioXMLFile(file, FileAccess.Read));
        }
    }
}
