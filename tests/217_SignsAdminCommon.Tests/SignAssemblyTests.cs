using System;
using System.IO;
using System.Linq;
using Bentley.MstnPlatformNET.InteropServices;
using SignsAdminCommon;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SignsAdminCommon.Tests
{
    /// <summary>The sign model on the host stand-in: a panel's fields read from its cell, an assembly saved and opened as XML.</summary>
    public class SignAssemblyTests : IDisposable
    {
        /// <summary>
        /// A unique folder per test, deleted with its files in Dispose.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "signsadmin-" + Guid.NewGuid().ToString("N"));
        private readonly ApplicationSettings settings = new ApplicationSettings();
        private readonly SignDefaultProperties defaults = new SignDefaultProperties();
        private readonly AppLogger logger;

        public SignAssemblyTests()
        {
            Directory.CreateDirectory(dir);
            Environment.SetEnvironmentVariable("HOME", dir);
            logger = new AppLogger("signs.log", "SignsAdminTests");
            Ustation.Ustation.Reset();
            // cell R1-1: two text elements with enter-data fields and one plain text, in library panels.cel
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "panels.cel") + "\"", "model create R1-1",
                "place text 0,0 \"STOP ___\"", "place text 0,1 \"STOP\"", "place text 0,2 \"__ AHEAD\"", "file save",
                "file new \"" + Path.Combine(dir, "signs.dgn") + "\"");
            // The definition that lets the name Stop, under Regulatory and R1, resolve to block
            // R1-1 in panels.cel.
            settings.panelDefs.Add(new PanelDef { App = "Regulatory", ClassName = "R1", ClassLibrary = "panels.cel", PanelName = "Stop", PanelBlock = "R1-1", PanelDesc = "Stop sign" });
            defaults.userPanelBlockFolder = dir + Path.DirectorySeparatorChar;
            defaults.userBrowse = dir;
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private SignPanel Panel()
        {
            // Application and PanelClass are set by the initializer before PanelName, which is
            // looked up within them.
            SignPanel panel = new SignPanel(logger, settings, Utilities.ComApp, defaults) { Application = "Regulatory", PanelClass = "R1" };
            panel.PanelName = "Stop";
            return panel;
        }

        [Fact]
        public void PanelNameTakesItsBlockAndMarksTheCellsDataFields()
        {
            SignPanel panel = Panel();
            Assert.Equal("R1-1", panel.BlockName);
            // "STOP ___" and "__ AHEAD" carry fields and fill the first two slots; the plain
            // "STOP" adds none, so the last four slots stay false.
            Assert.Equal(new[] { true, true, false, false, false, false }, panel.FieldsUsed);
        }

        /// <summary>A guide-sign class reads its cell from the user's custom guide file, not the panel library.</summary>
        [Fact]
        public void GuidePanelMarksTheGuideCellsDataFields()
        {
            string guide = Path.Combine(dir, "guide.cel");
            // The guide cell D1-1 has one field text; reopening signs.dgn makes it the active file
            // again.
            Ustation.Ustation.Run("file new \"" + guide + "\"", "model create D1-1", "place text 0,0 \"EXIT __\"", "file save",
                "file open \"" + Path.Combine(dir, "signs.dgn") + "\"");
            settings.guideSignClasses.Add("D1");
            settings.panelDefs.Add(new PanelDef { App = "Regulatory", ClassName = "D1", ClassLibrary = "panels.cel", PanelName = "Exit", PanelBlock = "D1-1" });
            defaults.userCustomGuide = guide;

            // D1 is a guide-sign class, so the cell comes from userCustomGuide even though its
            // definition names panels.cel; its one field marks only the first slot.
            SignPanel panel = new SignPanel(logger, settings, Utilities.ComApp, defaults) { Application = "Regulatory", PanelClass = "D1" };
            panel.PanelName = "Exit";
            Assert.Equal(new[] { true, false, false, false, false, false }, panel.FieldsUsed);
        }

        [Fact]
        public void SavedAssemblyOpensWithItsPanelsAndFields()
        {
            SignAssembly assembly = new SignAssembly(logger, settings, Utilities.ComApp, defaults);
            SignPanel panel = Panel();
            panel.Fields[1] = "AHEAD";
            assembly.Panels.Add(panel);
            string file = Path.Combine(dir, "A12.xml");
            // The save dialog is answered with the chosen path, so XMLSave writes A12.xml without
            // user input.
            using (new ModalDriver().OnFileDialog(d => file))
                assembly.XMLSave(assembly);

            SignAssembly opened = assembly.XMLOpen(file, false);
            Assert.Single(opened.Panels);
            Assert.Equal("R1-1", opened.Panels[0].BlockName);
            Assert.Equal("AHEAD", opened.Panels[0].Fields[1]);
            Assert.Equal(new[] { true, true, false, false, false, false }, opened.Panels[0].FieldsUsed);
            // Opening a file that does not exist gives null rather than an empty assembly.
            Assert.Null(assembly.XMLOpen(Path.Combine(dir, "missing.xml"), false));
        }

        /// <summary>Copy gives an assembly of its own panels (fields copied, later edits not shared).</summary>
        [Fact]
        public void CopyKeepsItsOwnPanels()
        {
            SignAssembly assembly = new SignAssembly(logger, settings, Utilities.ComApp, defaults) { Name = "A12" };
            SignPanel panel = Panel();
            panel.Fields[0] = "STOP";
            assembly.Panels.Add(panel);

            SignAssembly copy = assembly.Copy();
            Assert.Equal("A12", copy.Name);
            Assert.Equal("R1-1", copy.Panels.Single().BlockName);
            Assert.Equal("STOP", copy.Panels[0].Fields[0]);
            // Editing the copy's field leaves the original panel's "STOP" unchanged.
            copy.Panels[0].Fields[0] = "YIELD";
            Assert.Equal("STOP", panel.Fields[0]);
        }

        /// <summary>Copy keeps the post's block that its definition gave.</summary>
        [Fact]
        public void CopyKeepsItsPostBlock()
        {
            // The assembly's post is given this definition's State, SignType and Option, and the
            // copy's post must keep the block POST-1.
            settings.postDefs.Add(new PostDef { Installation = "Ground Mount", Mounting = "Single or Multi-Post", State = "Standard", SignType = "Aluminum", Option = "1", BlockName = "POST-1" });
            SignAssembly assembly = new SignAssembly(logger, settings, Utilities.ComApp, defaults);
            assembly.Post.State = "Standard";
            assembly.Post.SignType = "Aluminum";
            assembly.Post.Option = "1";

            Assert.Equal("POST-1", assembly.Copy().Post.BlockName);
        }
    }
}
