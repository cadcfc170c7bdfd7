using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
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

        /// <summary>With modify handling on, the host's change event for a post cell: an edit that leaves its origin
        /// keeps its connector; moving the post replaces the connector (drawing none, as connect on place is off).</summary>
        [Fact]
        public void MovingAPost_ReplacesItsConnector()
        {
            Ustation.Ustation.Run("BraviLia LoadMain");
            long[] cells = PlaceCells("0,0", "20,0");
            Ustation.Ustation.Run("place line 1,0 19,0");
            long line = HostRuntime.ActiveModel.Elements.Last(e => e.Type == "Line").Id;
            var assembly = new AssemblyItemType(ElementUtility.FindElementById(cells[0]));
            assembly.Attach("");
            assembly.Name = "A-12";
            new PostItemType(ElementUtility.FindElementById(cells[1])).Attach("", "A-12", "");
            new ConnectorItemType(ElementUtility.FindElementById(line)).Attach("A-12", cells[0].ToString(), cells[1].ToString());
            var post = HostRuntime.ActiveModel.Elements.Single(e => e.Id == cells[1]);
            var changed = (Bentley.MstnPlatformNET.AddIn.ElementChangedEventHandler)typeof(Bentley.MstnPlatformNET.AddIn)
                .GetField("ElementChangedEvent", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(SignsApp.App);
            SignsApp.ModifyEventEnabled = true;
            try
            {
                // The host hands the element as it was (its native reference) and as it is now.
                Action<ElementData> modify = old => changed(SignsApp.App, new Bentley.MstnPlatformNET.AddIn.ElementChangedEventArgs(
                    Bentley.MstnPlatformNET.AddIn.ChangeTrackKind.Modify, System.Runtime.InteropServices.GCHandle.ToIntPtr(System.Runtime.InteropServices.GCHandle.Alloc(old)),
                    ElementUtility.FindElementById(cells[1])));
                var before = new ElementData { Id = post.Id, Type = post.Type, Model = post.Model };
                before.Points.AddRange(post.Points);
                modify(before);
                Assert.NotNull(ElementUtility.FindElementById(line));

                post.Points[0] = new Bentley.GeometryNET.DPoint3d(post.Points[0].X, post.Points[0].Y + 5000, 0);
                modify(before);
                Assert.Null(ElementUtility.FindElementById(line));
            }
            finally
            {
                SignsApp.ModifyEventEnabled = false;
            }
        }

        private long[] PlaceCells(params string[] points)
        {
            Ustation.Ustation.Run("attach library \"" + Path.Combine(dir, "posts.cel") + "\"", "active cell P-1", "place cell");
            Ustation.Ustation.Run(points.Select(p => "point absolute " + p).Concat(new[] { "reset" }).ToArray());
            return HostRuntime.ActiveModel.Elements.Where(e => e.Type == "Cell").Select(e => e.Id).ToArray();
        }

        /// <summary>Assemblies A-10 and A-1 (a name that starts the other's): renaming A-1 renames only its own cell,
        /// and deleting A-1's post before it is placed again leaves A-10's post.</summary>
        [Fact]
        public void RenameAndPostDelete_OfAnAssemblyWhoseNameStartsAnother_LeaveTheOtherAlone()
        {
            long[] cells = PlaceCells("0,0", "20,0", "40,0", "60,0");
            var a10 = new AssemblyItemType(ElementUtility.FindElementById(cells[0]));
            a10.Attach("");
            a10.Name = "A-10";
            var a1 = new AssemblyItemType(ElementUtility.FindElementById(cells[1]));
            a1.Attach("");
            a1.Name = "A-1";
            new PostItemType(ElementUtility.FindElementById(cells[2])).Attach("", "A-10", "");
            new PostItemType(ElementUtility.FindElementById(cells[3])).Attach("", "A-1", "");

            var assembly = new SignAssembly { Name = "A-1" };
            PeltelinSigns.RenameAssembly(ref assembly, "B-1");
            PeltelinSigns.DeletePostByAssemblyname("A-1");

            Assert.Equal("A-10", new AssemblyItemType(ElementUtility.FindElementById(cells[0])).Name);
            Assert.Equal("B-1", new AssemblyItemType(ElementUtility.FindElementById(cells[1])).Name);
            Assert.Equal("A-10", new PostItemType(ElementUtility.FindElementById(cells[2])).AssemblyName);
            Assert.Null(ElementUtility.FindElementById(cells[3]));
        }

        /// <summary>What the main panel runs when it opens, on a file whose sign library is older (a post type with
        /// the old PayName and PayItem fields, no assembly type): the library gets the assembly type, and the upgrade
        /// keeps the posts' pay values under the new names.</summary>
        [Fact]
        public void OpeningOnAnOlderSignLibrary_AddsTheAssemblyTypeAndKeepsThePostPayValues()
        {
            long[] cells = PlaceCells("0,0", "20,0");
            var library = ItemTypeLibrary.Create("SignITL", SignsApp.GetActiveDgnFile());
            var postType = library.AddItemType("SignPostIT");
            foreach (string name in new[] { "PayName", "PayItem", "AssemblyName" })
                postType.AddProperty(name).Type = CustomProperty.TypeKind.String;
            library.Write();
            var post = ElementUtility.FindElementById(cells[1]);
            var item = new CustomItemHost(post, false).ApplyCustomItem(postType);
            item.SetAsString("PayName", "0700 20 11");
            item.SetAsString("PayItem", "SINGLE POST");
            item.ScheduleChanges(post);
            post.ReplaceInModel(post);

            SignsItemTypeLibrary.Create();
            new ItemTypeUpdater().UpdatePanelAndPostAttributes();

            var assembly = new AssemblyItemType(ElementUtility.FindElementById(cells[0]));
            assembly.Attach("");
            Assert.True(assembly.IsValid);
            var upgraded = new PostItemType(ElementUtility.FindElementById(cells[1]));
            Assert.Equal("0700 20 11", upgraded.PayItemNumber);
            Assert.Equal("SINGLE POST", upgraded.PayItemDescription);
        }

        /// <summary>A post label and a panel label with the configured text style missing from the file (the default
        /// "Standard" is not in a new file): both are still made, with the plain style. A panel label with every
        /// text line off but shapes on is made too.</summary>
        [Fact]
        public void Labels_WithTheTextStyleMissing_AreMadeWithThePlainStyle()
        {
            long[] cells = PlaceCells("0,0", "20,0");
            var post = new PostItemType(ElementUtility.FindElementById(cells[0]));
            post.Attach("", "A-1", "");
            var panel = new PanelItemType(ElementUtility.FindElementById(cells[1]));
            panel.Attach("A-1");
            var settings = Cadmanage.Properties.Settings.Default;
            try
            {
                Assert.NotNull(LabelUtility.CreateLabelPost(post));
                Assert.NotNull(LabelUtility.CreateLabelPanel(panel));
                settings.userLabelPanelName = false;
                settings.userAddLabelShapes = true;
                Assert.NotNull(LabelUtility.CreateLabelPanel(panel));
            }
            finally
            {
                settings.userLabelPanelName = true;
                settings.userAddLabelShapes = false;
            }
        }

        /// <summary>The label presets (SettingsLabel.xml beside the add-in), read on a machine whose culture writes a
        /// decimal comma: a preset missing an element is skipped and the next one still loads, with its spacing read
        /// as written (0.5, not 5).</summary>
        [Fact]
        public void LabelPresets_SkipABrokenOneAndReadSpacingInvariantly()
        {
            string file = Path.Combine(Path.GetDirectoryName(AddIn), "SettingsLabel.xml");
            string kept = File.ReadAllText(file);
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            try
            {
                string preset = "<labelsetting><Name>B</Name><General><Shapes>true</Shapes><Group>false</Group><Drag>None</Drag><Style>Standard</Style></General>"
                    + "<Panel><Name>true</Name><Size>false</Size><State>false</State><Layer>0</Layer><Spacing>0.5</Spacing></Panel>"
                    + "<Post><PayItem>true</PayItem><Station>true</Station><State>false</State><Layer>0</Layer><Spacing>1.5</Spacing></Post></labelsetting>";
                File.WriteAllText(file, "<labelsettings><labelsetting><Name>A</Name></labelsetting>" + preset + "</labelsettings>");
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");

                var presets = new LabelSettings().SignLabelSettings;

                Assert.Equal("B", presets.Single().Name);
                Assert.Equal(0.5, presets.Single().PanelSpacing);
                Assert.Equal(1.5, presets.Single().PostSpacing);
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
                File.WriteAllText(file, kept);
            }
        }
    }
}
