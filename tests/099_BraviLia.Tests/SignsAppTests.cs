using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using BraviLia;
using SignsCommon;
using Xunit;

namespace BraviLia.Tests
{
    /// <summary>
    /// The sign-assembly add-in (099, task BraviLia) loaded into ustation.exe: its key-ins through the host's dispatch,
    /// and the jobs the main panel starts (WPF does not run here): saving and opening an assembly, and the connector
    /// transition it runs when it opens.
    /// </summary>
    public class SignsAppTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "bravilia-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BraviLia.dll");

        public SignsAppTests()
        {
            Directory.CreateDirectory(dir);
            // The post cell library is found under the organisation folder.
            Environment.SetEnvironmentVariable("PELTELIN_ORGANIZATION_2024", dir + Path.DirectorySeparatorChar);
            // The pay-item databases the add-in loads when it starts (the standards folder).
            File.WriteAllText(Path.Combine(dir, "payitemdb.xml"), "<PayitemDatabase><Category Title=\"Signing\"><PayItem><Attributes><Id>0700 20 11</Id><Description>SINGLE POST</Description></Attributes></PayItem></Category></PayitemDatabase>");
            File.WriteAllText(Path.Combine(dir, "AECMERGE.XML"), "<PayItemReference><PayItem><PayItemID><ID>0700 20 11</ID></PayItemID><PayItemDescription>SINGLE POST</PayItemDescription><UnitOfMeasure units=\"AS\" /></PayItem></PayItemReference>");
            Dralelin.Properties.Settings.Default.userPayItemDatabaseLocation = Path.Combine(dir, "payitemdb.xml");
            Dralelin.Properties.Settings.Default.userAECMergeDatabaseLocation = Path.Combine(dir, "AECMERGE.XML");
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "posts.cel") + "\"", "model create P-1", "place line -0.25,0 0.25,0", "file save",
                "file new \"" + Path.Combine(dir, "signs.dgn") + "\"", "mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static SignAssembly Assembly()
        {
            var assembly = new SignAssembly { Name = "A-12" };
            var panel = new SignPanel { Application = "MUTCD", PanelClass = "Regulatory", State = "Proposed", Row = 1, Column = 1, Location = "L" };
            panel.PanelName = "R1-1";
            assembly.Panels.Add(panel);
            assembly.Post = new SignPost { BlockName = "P-1", State = "Proposed", PayItem = "0700 20 11", PayName = "SINGLE POST" };
            return assembly;
        }

        /// <summary>mdl load starts the add-in; its LoadMain key-in reads the sign settings beside it (the panel
        /// definitions of Peltelin.Signs.xml) before it opens the main panel.</summary>
        [Fact]
        public void LoadMain_ReadsTheSignSettings()
        {
            string output = Ustation.Ustation.Run("BraviLia LoadMain");

            Assert.NotNull(SignsApp.App);
            Assert.NotNull(SignsApp.appSettings);
            Assert.Contains(SignsApp.appSettings.panelDefs, d => d.PanelName == "R1-1" && d.ClassName == "Regulatory");
            Assert.Contains("MUTCD", SignsApp.appSettings.GetApplications());
            Assert.Equal("SIGN-POST-PROPOSED", SignsApp.appSettings.GetPostLayer("Proposed"));
        }

        /// <summary>Save writes the assembly to the file the save dialog names; Open reads its name (the file's),
        /// panels and post back.</summary>
        [Fact]
        public void SaveAndOpen_RoundTripTheAssembly()
        {
            string file = Path.Combine(dir, "A-12.xml");
            using (new Ustation.ModalDriver().OnFileDialog(d => file))
                SignAssembly.XMLSave(Assembly());

            SignAssembly opened = SignAssembly.XMLOpen(file.Replace('/', '\\'), false);

            Assert.Equal("A-12", opened.Name);
            Assert.Equal("R1-1", opened.Panels.Single().PanelName);
            Assert.Equal("Proposed", opened.Panels.Single().State);
            Assert.Equal("P-1", opened.Post.BlockName);
            Assert.Equal("0700 20 11", opened.Post.PayItem);
        }

        /// <summary>A file that is not an assembly opens as null.</summary>
        [Fact]
        public void Open_OfAFileThatIsNoAssembly_GivesNull()
        {
            string file = Path.Combine(dir, "x.xml");
            File.WriteAllText(file, "not xml");

            Assert.Null(SignAssembly.XMLOpen(file, false));
        }

        /// <summary>The connector transition the main panel runs when it opens: a connector an older version drew,
        /// naming only its assembly, gets the ids of its assembly (source) and of the assembly's post (target).</summary>
        [Fact]
        public void ConnectorUpdaterPlan_GivesAnOldConnectorItsAssemblyAndPost()
        {
            // The panel runs the plan once LoadMain has set the add-in up (its WPF panel does not open here).
            Ustation.Ustation.Run("BraviLia LoadMain");
            Ustation.Ustation.Run("attach library \"" + Path.Combine(dir, "posts.cel") + "\"", "active cell P-1", "place cell",
                "point absolute 0,0", "point absolute 20,0", "reset", "place line 1,0 19,0");
            long[] cells = HostRuntime.ActiveModel.Elements.Where(e => e.Type == "Cell").Select(e => e.Id).ToArray();
            long line = HostRuntime.ActiveModel.Elements.Last(e => e.Type == "Line").Id;
            var assembly = new AssemblyItemType(ElementUtility.FindElementById(cells[0]));
            assembly.Attach("");
            assembly.Name = "A-12";
            new PostItemType(ElementUtility.FindElementById(cells[1])).Attach("", "A-12", "");
            new ConnectorItemType(ElementUtility.FindElementById(line)).Attach("A-12", "", "");

            new VersionTools.TransitionPlans.ConnectorUpdaterPlan().ExecutePlan();

            var connector = new ConnectorItemType(ElementUtility.FindElementById(line));
            Assert.Equal(cells[0].ToString(), connector.SourceItemId);
            Assert.Equal(cells[1].ToString(), connector.TargetItemId);
        }
    }
}
