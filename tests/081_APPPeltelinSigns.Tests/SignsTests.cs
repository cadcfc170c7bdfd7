/*
 * Runs the sign plug-in inside an AcadSession. The constructor writes block library drawings to a
 * temp folder of its own, points the plug-in's Settings.Default at them, opens a new drawing and
 * netloads the plug-in. Commands are typed through Run, which queues the prompt answers, executes,
 * drops unused answers and returns only the text that command wrote. Assembly builds a
 * SignAssembly, adds it to the plug-in's static list and makes it current, ahead of each draw
 * command. Blocks, Label and AttributeText read model space back; DrawLabel, CleanUp and Upgrade
 * reach non-public code by reflection; HostCopy supplies COPY for one test.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Acad;
using APP.PeltelinSigns;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using BelneVel;
using Common;
using Dralelin.Properties;
using SignsCommon;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PeltelinSigns.Tests
{
    /// <summary>
    /// The sign plug-in netloaded into acad.exe's dispatch on a new drawing, with block libraries made for each test
    /// (a post block, and panel blocks with a FIELD1 attribute). Its toolbox is WPF (which Mono lacks): the assembly
    /// the toolbox would build is set on the plug-in's state, as the toolbox sets it, and the commands then run
    /// through the dispatch.
    /// </summary>
    public class SignsTests : IDisposable
    {
        /// <summary>
        /// The plug-in DLL is expected in the test output folder.
        /// </summary>
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.Signs.dll");
        /// <summary>
        /// A GUID in "N" form (32 hex digits, no hyphens) gives each test instance its own folder;
        /// Dispose deletes it with everything in it.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "signs-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Answers for the session's prompts, consumed in order; the reader below returns null once
        /// it is empty.
        /// </summary>
        private readonly Queue<string> input = new Queue<string>();
        private readonly StringWriter output = new StringWriter();
        private readonly AcadSession session;

        public SignsTests()
        {
            Directory.CreateDirectory(dir);
            // posts.dwg holds the plain post block; mutcd.dwg holds two panel blocks that each
            // carry a FIELD1 attribute.
            MakeLibrary(Path.Combine(dir, "posts.dwg"), ("POST-SINGLE", false));
            MakeLibrary(Path.Combine(dir, "mutcd.dwg"), ("R1-1", true), ("W1-1", true));
            var s = Settings.Default;
            s.userPostBlockLib = Path.Combine(dir, "posts.dwg");
            s.userPanelBlockFolder = dir + Path.DirectorySeparatorChar;
            // Absolute rotation at angle 0, no active alignment and no connecting on place: placed
            // blocks sit unrotated, and the only connector in a drawing is one a test asks for.
            s.userRotation = "Absolute";
            s.userAngle = 0;
            s.userActiveAlignmentName = "";
            s.userConnectOnPlace = false;
            s.userAssemblyNamePrefix = "SA-";

            session = new AcadSession(() => input.Count > 0 ? input.Dequeue() : null, output);
            // The new drawing comes before the netload, so the plug-in starts with a document
            // open.
            session.Execute("new");
            session.Execute("netload " + Plugin);
        }

        public void Dispose()
        {
            // The session is quit first; then the libraries and any drawing a test saved in the
            // folder are deleted with it.
            session.Quit();
            Directory.Delete(dir, true);
        }

        private string Run(string command, params string[] answers)
        {
            foreach (var a in answers) input.Enqueue(a);
            // The offset is the length of all output so far, so Substring returns only what this
            // command wrote.
            int start = output.ToString().Length;
            session.Execute(command);
            // Answers the command didn't read are dropped so they can't feed the next command's
            // prompts.
            input.Clear();
            return output.ToString().Substring(start);
        }

        /// <summary>A drawing holding the named blocks (a 30 by 30 square; with a FIELD1 attribute when asked).</summary>
        private static void MakeLibrary(string path, params (string name, bool field)[] blocks)
        {
            // Database(true, true) builds a default drawing with no document attached, which only
            // exists to be saved as a library.
            using (var db = new Database(true, true))
            {
                using (var tr = db.TransactionManager.StartTransaction())
                {
                    var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForWrite);
                    foreach (var (name, field) in blocks)
                    {
                        // Each block is added to the table before its transaction registers it;
                        // its square runs from 0,0 to 30,30, so the base point is the lower-left
                        // corner.
                        var btr = new BlockTableRecord { Name = name };
                        bt.Add(btr);
                        tr.AddNewlyCreatedDBObject(btr, true);
                        foreach (var line in new[] { new Line(new Point3d(0, 0, 0), new Point3d(30, 0, 0)), new Line(new Point3d(30, 0, 0), new Point3d(30, 30, 0)),
                                                     new Line(new Point3d(30, 30, 0), new Point3d(0, 30, 0)), new Line(new Point3d(0, 30, 0), new Point3d(0, 0, 0)) })
                        {
                            btr.AppendEntity(line);
                            tr.AddNewlyCreatedDBObject(line, true);
                        }
                        if (field)
                        {
                            // The attribute sits at the square's centre with empty default text;
                            // the panel's first field fills it when placed.
                            var att = new AttributeDefinition { Tag = "FIELD1", TextString = "", Position = new Point3d(15, 15, 0), Height = 2 };
                            btr.AppendEntity(att);
                            tr.AddNewlyCreatedDBObject(att, true);
                        }
                    }
                    tr.Commit();
                }
                // Saved after the commit, once all blocks are in the table.
                db.SaveAs(path, DwgVersion.Current);
            }
        }

        /// <summary>The assembly the toolbox builds: a post (and a stop sign panel when asked), made current.</summary>
        private static SignAssembly Assembly(string name, bool withPanel)
        {
            var assembly = new SignAssembly { Name = name, DisplayName = name };
            assembly.Post = new SignPost
            {
                AssemblyName = name, PayName = "0700-1-11", PayItem = "SINGLE POST SIGN, F&I GM, LESS THAN 12 SF",
                BlockName = "POST-SINGLE", State = "Proposed", Installation = "Ground", Mounting = "Single Post", SignType = "Single Column", Option = "New",
            };
            // The panel structure is chosen only with a panel; without one the assembly is post
            // only.
            assembly.Structure = withPanel ? SignAssembly.PanelAndPost : SignAssembly.PostOnly;
            if (withPanel)
            {
                var panel = new SignPanel { AssemblyName = name, Application = "MUTCD", PanelClass = "Regulatory", Row = 1, Column = 1, Front = true, State = "Proposed" };
                panel.PanelName = "R1-1";
                panel.PanelSize = "30";
                // Fields[0] is the text FIELD1 shows on the placed panel, read back as "STOP".
                panel.Fields[0] = "STOP";
                panel.PayName = "0700-2-11";
                panel.PayItem = "SIGN PANEL";
                assembly.Panels.Add(panel);
            }
            // The list is static and nothing in this class empties it between tests except the
            // OPEN test's Clear, so each test uses its own assembly name.
            APP.PeltelinSigns.PeltelinSigns.Assemblies.Add(assembly);
            APP.PeltelinSigns.PeltelinSigns.SetCurAssembly(assembly);
            return assembly;
        }

        private static List<BlockReference> Blocks()
        {
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForRead);
                // Erased ids are skipped so removed entities don't count in Single checks.
                return ms.Cast<ObjectId>().Where(id => !id.IsErased).Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<BlockReference>().ToList();
            }
        }

        /// <summary>
        /// Handles as text are the answers Run types at the commands' entity prompts.
        /// </summary>
        private static string Handle(DBObject o) => o.Handle.ToString();

        [Fact]
        public void Netload_StartsThePluginWithItsSettingsAndCommands()
        {
            Assert.NotNull(SignsApp.peltelinSigns);
            foreach (var c in new[] { "FDOTDRAWPANELENT", "FDOTDRAWPANELFREE", "FDOTDRAWPOSTENT", "FDOTDRAWPOSTFREE", "FDOTCONNECTPANELPOST", "FDOTCONNECTXREF",
                                      "FDOTGROUPLABEL", "FDOTUNGROUPLABEL", "FDOTUPDATEALIGNMENT", "FDOTPANELLABEL", "FDOTPOSTLABEL", "FDOTPOSTLABELCOUNT",
                                      "FDOTPANELXDATA", "FDOTPOSTXDATA", "FDOTCONNECTORXDATA" })
                Assert.Contains(c, session.CommandNames);
            // None of these settings are set by this class; they are what the plug-in loaded
            // during netload.
            var settings = APP.PeltelinSigns.PeltelinSigns.appSettings;
            Assert.Equal(new[] { "Proposed", "Existing", "Remove", "Relocate" }, settings.GetStateNames());
            Assert.Equal(new[] { "R1-1", "R2-1" }, settings.GetPanelNames("MUTCD", "Regulatory"));
            Assert.Equal("SIGN-POST-REMOVE", settings.GetPostLayer("remove"));
            Assert.True(settings.UseGuideSign("Guide"));
            Assert.Equal(3, settings.postDefs.Count);
        }

        [Fact]
        public void DrawPostFree_PlacesThePostBlockWithItsRecordsShownByPostXData()
        {
            Assembly("SA-1", false);
            // The one answer is the insertion point.
            Run("FDOTDRAWPOSTFREE", "100,50");
            var post = Blocks().Single();
            Assert.Equal("POST-SINGLE", post.Name);
            Assert.Equal("SA-1", APP.PeltelinSigns.PeltelinSigns.GetPostAssemblyNameXrecord(post.ObjectId));

            // The post's handle answers FDOTPOSTXDATA's selection; its records are printed to the
            // command output.
            string shown = Run("FDOTPOSTXDATA", Handle(post));
            Assert.Contains("SA-1", shown);
            Assert.Contains("0700-1-11", shown);
            Assert.Contains("POST-SINGLE", shown);
        }

        private static ObjectId AddAlignment(string name, Point2d start, Point2d end)
        {
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForWrite);
                // A straight alignment along the x axis from 0,0, so a point's station is its x
                // distance.
                var align = new Autodesk.Civil.DatabaseServices.Alignment { Name = name, StartPoint = start, EndPoint = end };
                ObjectId id = ms.AppendEntity(align);
                tr.AddNewlyCreatedDBObject(align, true);
                tr.Commit();
                return id;
            }
        }

        private static string AttributeText(BlockReference br)
        {
            using (var tr = Active.Database.TransactionManager.StartTransaction())
                return string.Join(",", br.AttributeCollection.Cast<ObjectId>().Select(id => ((AttributeReference)tr.GetObject(id, OpenMode.ForRead)).TextString));
        }

        [Fact]
        public void DrawPanelFree_PlacesTheGroupedPanelWithItsFieldsShownByPanelXData()
        {
            Assembly("SA-2", true);
            Run("FDOTDRAWPANELFREE", "40,40");
            var panel = Blocks().Single();
            Assert.Equal("R1-1", panel.Name);
            Assert.Equal("STOP", AttributeText(panel));
            Assert.Equal("SA-2", APP.PeltelinSigns.PeltelinSigns.GetPanelAssemblyNameXrecord(panel.ObjectId));
            // The position record is Front, Row, Column from Assembly: True, 1, 1.
            Assert.Equal("True,1,1", APP.PeltelinSigns.PeltelinSigns.GetPanelPositionXrecord(panel.ObjectId));
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var groups = (DBDictionary)tr.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForRead);
                var group = (Group)tr.GetObject(groups.GetAt("SA-2"), OpenMode.ForRead);
                // The group named after the assembly holds the panel alone.
                Assert.Equal(new[] { panel.ObjectId }, group.GetAllEntityIds());
            }

            string shown = Run("FDOTPANELXDATA", Handle(panel));
            Assert.Contains("MUTCD", shown);
            Assert.Contains("Regulatory", shown);
            // "Stop" is the panel description, not the "STOP" field text.
            Assert.Contains("Stop", shown);
        }

        [Fact]
        public void DrawPostOnAlignment_LinksThePostToTheAlignmentAndItsStation()
        {
            var alignId = AddAlignment("Main St", new Point2d(0, 0), new Point2d(1000, 0));
            Assembly("SA-3", false);
            // Answers: the alignment's handle, then the insertion point.
            Run("FDOTDRAWPOSTENT", alignId.Handle.ToString(), "250,20");
            var post = Blocks().Single();
            Assert.Equal("Main St", Settings.Default.userActiveAlignmentName);
            Assert.Equal("Main St", APP.PeltelinSigns.PeltelinSigns.GetAlignmentNameFromSign(post.ObjectId));
            // 250 along the alignment formats as 2+50.00: hundreds before the plus, then two
            // decimals.
            Assert.Equal("2+50.00", APP.PeltelinSigns.PeltelinSigns.GetStation(post.ObjectId));
        }

        [Fact]
        public void ConnectPanelPost_DrawsTheConnectorShownByConnectorXData()
        {
            Assembly("SA-4", true);
            Run("FDOTDRAWPANELFREE", "40,100");
            Run("FDOTDRAWPOSTFREE", "40,20");
            var panel = Blocks().Single(b => b.Name == "R1-1");
            var post = Blocks().Single(b => b.Name == "POST-SINGLE");

            // Answers: the panel, then the post.
            Run("FDOTCONNECTPANELPOST", Handle(panel), Handle(post));
            Line connector;
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForRead);
                connector = ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<Line>().Single();
            }
            Assert.True(APP.PeltelinSigns.PeltelinSigns.ContainsXrecord(connector.ObjectId, "Connector"));
            // Away from the origin, the connector runs from the panel's bottom edge to the post's top edge.
            Assert.Equal(panel.GeometricExtents.MinPoint.Y, connector.StartPoint.Y, 6);
            Assert.Equal(post.GeometricExtents.MaxPoint.Y, connector.EndPoint.Y, 6);
            string shown = Run("FDOTCONNECTORXDATA", Handle(connector));
            Assert.Contains(Handle(post), shown);

            // Connecting the same pair again only reports it.
            string again = Run("FDOTCONNECTPANELPOST", Handle(panel), Handle(post));
            Assert.Contains("already connected", again);
        }

        [Fact]
        public void UpdateAlignment_MovesThePostAlongItsAlignmentToTheNewStation()
        {
            var alignId = AddAlignment("Main St", new Point2d(0, 0), new Point2d(1000, 0));
            Assembly("SA-5", false);
            Run("FDOTDRAWPOSTENT", alignId.Handle.ToString(), "250,20");
            var post = Blocks().Single();

            // Answers: the post, an empty answer to the second prompt, then the new point; at x
            // 600 the station becomes 6+00.00.
            Run("FDOTUPDATEALIGNMENT", Handle(post), "", "600,-10");
            Assert.Equal("6+00.00", APP.PeltelinSigns.PeltelinSigns.GetStation(post.ObjectId));
        }

        /// <summary>Moving a labelled post with FDOTUPDATEALIGNMENT updates the station its label shows.</summary>
        [Fact]
        public void UpdateAlignment_TheMovedPostsLabelShowsTheNewStation()
        {
            var alignId = AddAlignment("Main St", new Point2d(0, 0), new Point2d(1000, 0));
            Assembly("SA-13", false);
            Run("FDOTDRAWPOSTENT", alignId.Handle.ToString(), "250,20");
            var post = Blocks().Single();
            Settings.Default.userLabelPostPayItem = false;
            Settings.Default.userLabelPostStation = true;
            Settings.Default.userLabelPostState = false;
            Settings.Default.userLabelPostLayer = "0";
            // The jig's selection takes the handle and label point as one answer, "handle x,y".
            input.Enqueue(Handle(post) + " 260,40");
            // No pay item text, only the station; the settings above limit the label to that.
            Assert.True(DrawLabel(new List<string>(), "STA. 2+50.00", "", false, "SA-13", post.ObjectId));

            Run("FDOTUPDATEALIGNMENT", Handle(post), "", "600,-10");
            var label = Label();
            // After the move one of the label's text overrides reads the new station.
            Assert.Contains("STA. 6+00.00", label.GetTextComponentIds().Cast<ObjectId>().Select(label.GetTextComponentOverride));
        }

        /// <summary>
        /// The label commands pick their sign through a jig that shows WPF windows beside the cursor, which Mono can't
        /// load: the label job behind them (style, note label, text, sign link, placement) is called as they call it.
        /// </summary>
        private static bool DrawLabel(List<string> nameOrPayItems, string sizeOrStation, string state, bool isPanel, string assembly, ObjectId signId,
                                      List<ObjectId> oldLabels = null) =>
            (bool)typeof(pnlLabelCommands).GetMethod("DrawC3DLabel", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static)
                .Invoke(null, new object[] { nameOrPayItems, sizeOrStation, state, isPanel, false, assembly, ObjectId.Null, signId, oldLabels ?? new List<ObjectId>() });

        private static Autodesk.Civil.DatabaseServices.NoteLabel Label()
        {
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForRead);
                // Single fails unless exactly one unerased note label is in model space.
                return ms.Cast<ObjectId>().Where(id => !id.IsErased).Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<Autodesk.Civil.DatabaseServices.NoteLabel>().Single();
            }
        }

        [Fact]
        public void PanelOnAlignmentAndPostLabel_TheLabelIsLinkedToThePostAndGroupLabelJoinsItToTheAssembly()
        {
            var alignId = AddAlignment("Main St", new Point2d(0, 0), new Point2d(1000, 0));
            Assembly("SA-6", true);
            Run("FDOTDRAWPANELENT", alignId.Handle.ToString(), "250,60");
            Run("FDOTDRAWPOSTENT", alignId.Handle.ToString(), "250,20");
            var panel = Blocks().Single(b => b.Name == "R1-1");
            var post = Blocks().Single(b => b.Name == "POST-SINGLE");
            // Worked: with the base at the lower-left corner, 250 minus 15 is 235 and 60 minus 15
            // is 45.
            Assert.Equal(new Point3d(235, 45, 0), panel.Position);   // the 30 by 30 panel centred on the picked point
            Settings.Default.userLabelPostPayItem = true;
            Settings.Default.userLabelPostStation = true;
            Settings.Default.userLabelPostState = false;
            Settings.Default.userLabelPostLayer = "0";

            foreach (var a in new[] { Handle(post) + " 260,40" }) input.Enqueue(a);
            // GetStation gives 2+50.00, so the station text is "STA. 2+50.00".
            Assert.True(DrawLabel(new List<string> { "0700-1-11" }, "STA. " + APP.PeltelinSigns.PeltelinSigns.GetStation(post.ObjectId), "", false, "SA-6", post.ObjectId));
            var label = Label();
            Assert.Equal(new Point3d(260, 40, 0), label.LabelLocation);
            Assert.Equal(post.ObjectId, APP.PeltelinSigns.PeltelinSigns.GetLabelSign(label.ObjectId));
            Assert.Equal(new[] { label.ObjectId }, APP.PeltelinSigns.PeltelinSigns.GetLabels(post.ObjectId));
            var texts = label.GetTextComponentIds().Cast<ObjectId>().Select(label.GetTextComponentOverride).ToList();
            // The text components come in order: pay item first, then station.
            Assert.Equal(new[] { "0700-1-11", "STA. 2+50.00" }, texts);

            string grouped = Run("FDOTGROUPLABEL", Handle(label));
            Assert.Contains("Label added to group.", grouped);
            // A second group request only reports that the label is already grouped.
            Assert.Contains("Label already in group.", Run("FDOTGROUPLABEL", Handle(label)));
            Assert.Contains("Label removed from group.", Run("FDOTUNGROUPLABEL", Handle(label)));
        }

        /// <summary>Labelling a labelled post again and cancelling the placement keeps the old label and leaves no new one.</summary>
        [Fact]
        public void PostLabel_CancellingThePlacementKeepsTheOldLabel()
        {
            Assembly("SA-11", false);
            Run("FDOTDRAWPOSTFREE", "40,20");
            var post = Blocks().Single();
            Settings.Default.userLabelPostPayItem = true;
            Settings.Default.userLabelPostLayer = "0";
            input.Enqueue(Handle(post) + " 60,40");
            Assert.True(DrawLabel(new List<string> { "0700-1-11" }, "", "", false, "SA-11", post.ObjectId));
            var label = Label();

            // The queue is empty for this call, so its placement prompt gets a null answer; the
            // call returns false and the first label stays the only one.
            Assert.False(DrawLabel(new List<string> { "0700-1-11" }, "", "", false, "SA-11", post.ObjectId, APP.PeltelinSigns.PeltelinSigns.GetLabels(post.ObjectId)));
            Assert.Equal(label.ObjectId, Label().ObjectId);
        }

        /// <summary>Copying a plain line (no connector record) with COPY keeps the copy.</summary>
        [Fact]
        public void Copy_KeepsACopiedPlainLine()
        {
            // Netloading this test assembly registers HostCopy's COPY command in the session.
            session.Execute("netload " + typeof(HostCopy).Assembly.Location);
            ObjectId lineId;
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForWrite);
                var line = new Line(new Point3d(0, 0, 0), new Point3d(50, 0, 0));
                lineId = ms.AppendEntity(line);
                tr.AddNewlyCreatedDBObject(line, true);
                tr.Commit();
            }
            // The one answer is the line's handle, read by COPY's entity prompt.
            Run("COPY", lineId.Handle.ToString());
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForRead);
                // Two lines: the original and its copy.
                Assert.Equal(2, ms.Cast<ObjectId>().Where(id => !id.IsErased).Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<Line>().Count());
            }
        }

        [Fact]
        public void SaveAndOpenAssembly_TheAssemblyXmlKeepsPanelsPostAndLabelSettings()
        {
            var saved = Assembly("SA-7", true);
            // The assembly takes its name from the file name after the last backslash (a Windows path; MONO_IOMAP maps it).
            string file = dir.Replace('/', '\\') + "\\SA-7.xml";
            Settings.Default.userLabelPostStation = true;
            // The ModalDriver answers XMLSave's file dialog with the path built above; disposing
            // it ends that answering.
            using (var driver = new ModalDriver().OnFileDialog(d => file))
                SignAssembly.XMLSave(saved);
            Assert.True(File.Exists(Path.Combine(dir, "SA-7.xml")));

            // Cleared before opening, so the true read at the end can only come from the file.
            Settings.Default.userLabelPostStation = false;
            var opened = SignAssembly.XMLOpen(file, true);
            Assert.Equal("SA-7", opened.Name);
            Assert.Equal(SignAssembly.PanelAndPost, opened.Structure);
            Assert.Equal("0700-1-11", opened.Post.PayName);
            Assert.Equal("POST-SINGLE", opened.Post.BlockName);
            var panel = opened.Panels.Single();
            Assert.Equal("R1-1", panel.PanelName);
            // The description was never set in Assembly; it comes back as "Stop".
            Assert.Equal("Stop", panel.PanelDescription);
            Assert.True(Settings.Default.userLabelPostStation);   // the label settings come back with loadSettings
        }

        [Fact]
        public void ContextMenu_OnASignOffersTheAssemblyActionsAndConnectJoinsPanelAndPost()
        {
            Assembly("SA-8", true);
            Run("FDOTDRAWPANELFREE", "40,100");
            Run("FDOTDRAWPOSTFREE", "40,20");
            var panel = Blocks().Single(b => b.Name == "R1-1");
            // Pre-selects the panel so the menu's popup sees it as the selection.
            Active.Editor.SetImpliedSelection(new[] { panel.ObjectId });

            // Takes the last context menu registered for block references; OnPopup builds its
            // items from the current selection.
            var menu = Autodesk.AutoCAD.ApplicationServices.Application.ObjectContextMenus
                .Last(m => m.rxClass.Equals(Autodesk.AutoCAD.Runtime.RXObject.GetClass(typeof(BlockReference)))).menu;
            menu.OnPopup();
            var signs = menu.MenuItems.Single();
            Assert.Equal("PELTELIN Signs", signs.Text);
            Assert.Equal(new[] { "Connect", "Edit", "Highlight", "Label", "View" }, signs.MenuItems.Select(i => i.Text));

            // Clicking Connect joins the selected panel to its assembly's post with one connector
            // line.
            signs.MenuItems.Single(i => i.Text == "Connect").PerformClick();
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForRead);
                var connector = ms.Cast<ObjectId>().Select(id => tr.GetObject(id, OpenMode.ForRead)).OfType<Line>().Single();
                Assert.True(APP.PeltelinSigns.PeltelinSigns.ContainsXrecord(connector.ObjectId, "Connector"));
            }
        }

        [Fact]
        public void ContextMenu_WithALabelOfARemovedPost_StillOffersTheActionsForTheSelectedPanel()
        {
            Assembly("SA-12", true);
            Run("FDOTDRAWPANELFREE", "40,100");
            Run("FDOTDRAWPOSTFREE", "40,20");
            var panel = Blocks().Single(b => b.Name == "R1-1");
            var post = Blocks().Single(b => b.Name == "POST-SINGLE");
            input.Enqueue(Handle(post) + " 60,40");
            Assert.True(DrawLabel(new List<string> { "0700-1-11" }, "", "", false, "SA-12", post.ObjectId));
            APP.PeltelinSigns.PeltelinSigns.RemoveEnt(post.ObjectId);
            // The selection mixes a label whose post is gone with a live panel; the menu must
            // still build its one signs item.
            Active.Editor.SetImpliedSelection(new[] { Label().ObjectId, panel.ObjectId });

            var menu = Autodesk.AutoCAD.ApplicationServices.Application.ObjectContextMenus
                .Last(m => m.rxClass.Equals(Autodesk.AutoCAD.Runtime.RXObject.GetClass(typeof(BlockReference)))).menu;
            menu.OnPopup();
            Assert.Equal("PELTELIN Signs", menu.MenuItems.Single().Text);
        }

        /// <summary>WindowCleanUp's list and its Remove buttons call CleanUp (the window is WPF): called as they call it.</summary>
        [Fact]
        public void CleanUp_FindsAndRemovesTheOrphanedLabelAndItsUnusedStyle()
        {
            Assembly("SA-9", false);
            Run("FDOTDRAWPOSTFREE", "40,20");
            var post = Blocks().Single();
            input.Enqueue(Handle(post) + " 60,40");
            Assert.True(DrawLabel(new List<string> { "0700-1-11" }, "", "", false, "SA-9", post.ObjectId));
            var label = Label();

            var cleanUpType = typeof(APP.PeltelinSigns.PeltelinSigns).Assembly.GetType("APP.PeltelinSigns.CleanUp");
            // The true argument lets Activator use a non-public parameterless constructor.
            object cleanUp = Activator.CreateInstance(cleanUpType, true);
            object Call(string name, params object[] args) =>
                cleanUpType.GetMethod(name, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(cleanUp, args);

            Assert.Empty((List<ObjectId>)Call("GetOrphanedLabels"));
            Assert.Empty((List<string>)Call("GetUnusedLabelStyles"));
            // Removing the post leaves its label pointing at nothing, which makes it orphaned.
            APP.PeltelinSigns.PeltelinSigns.RemoveEnt(post.ObjectId);
            Assert.Equal(new[] { label.ObjectId }, (List<ObjectId>)Call("GetOrphanedLabels"));

            Call("RemoveLabel", label.ObjectId);
            Assert.True(label.IsErased);
            // With the label erased, the style it used has no users left.
            var unused = (List<string>)Call("GetUnusedLabelStyles");
            Assert.Single(unused);
            Call("RemoveUnusedLabelStyle", unused[0]);
            Assert.Empty((List<string>)Call("GetUnusedLabelStyles"));
            Assert.False(Active.NoteLabelStyles.Contains(unused[0]));
        }

        /// <summary>Opening a drawing (the document events): its placed assemblies are read back into the plug-in.</summary>
        [Fact]
        public void OpenDrawing_ImportsTheAssembliesPlacedInIt()
        {
            Assembly("SA-10", true);
            Run("FDOTDRAWPANELFREE", "40,100");
            Run("FDOTDRAWPOSTFREE", "40,20");
            string drawing = Path.Combine(dir, "signs.dwg");
            // The saved drawing holds the placed panel and post; clearing the list next makes the
            // OPEN the only way the assembly can return.
            Run("SAVEAS " + drawing);
            APP.PeltelinSigns.PeltelinSigns.Assemblies.Clear();

            // Opening the drawing fires the document events that read its assemblies back.
            Run("OPEN " + drawing);
            var assembly = APP.PeltelinSigns.PeltelinSigns.Assemblies.Single(a => a.Name == "SA-10");
            Assert.Equal(SignAssembly.PanelAndPost, assembly.Structure);
            Assert.Equal("POST-SINGLE", assembly.Post.BlockName);
            Assert.Equal("0700-1-11", assembly.Post.PayName);
            var panel = assembly.Panels.Single();
            Assert.Equal("R1-1", panel.PanelName);
            Assert.Equal("Stop", panel.PanelDescription);
            Assert.Equal("30", panel.PanelSize);
        }

        /// <summary>The upgrade of a drawing of an older release (run as the document events run it): an old post
        /// block's data string becomes its Post record, type first.</summary>
        [Fact]
        public void Upgrade_AnOldPostBlockKeepsItsTypeAndSizes()
        {
            ObjectId postId;
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                // XData can only name a registered application, so the name is added to the RegApp
                // table first.
                var apps = (RegAppTable)tr.GetObject(Active.Database.RegAppTableId, OpenMode.ForWrite);
                var app = new RegAppTableRecord { Name = "peltelin.signs" };
                apps.Add(app);
                tr.AddNewlyCreatedDBObject(app, true);
                var bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForWrite);
                var block = new BlockTableRecord { Name = "OLD-POST" };
                bt.Add(block);
                tr.AddNewlyCreatedDBObject(block, true);
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForWrite);
                var post = new BlockReference(new Point3d(10, 10, 0), block.ObjectId);
                postId = ms.AppendEntity(post);
                tr.AddNewlyCreatedDBObject(post, true);
                // type, size1, size2, thickness, weight, length, spacing, station, offset, rotation, family, key, id
                post.XData = new ResultBuffer(new TypedValue(1001, "peltelin.signs"),
                                              new TypedValue(1000, "U-CHANNEL;;2;;3;;0.25;;4;;12;;6;;100;;5;;0;;STEEL;;post;;1A"));
                tr.Commit();
            }

            // Calls the private static UpgradeBlock directly on the post.
            typeof(APP.PeltelinSigns.PeltelinSigns).Assembly.GetType("APP.PeltelinSigns.Upgrade")
                .GetMethod("UpgradeBlock", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).Invoke(null, new object[] { postId });
            var values = APP.PeltelinSigns.PeltelinSigns.GetXrecordValues(postId, "Post").Select(v => v.Value.ToString());
            // Type then family lead the Post record, then size1, size2, thickness, weight and
            // length: U-CHANNEL, STEEL, 2, 3, 0.25, 4, 12; only these seven are checked.
            Assert.Equal(new[] { "U-CHANNEL", "STEEL", "2", "3", "0.25", "4", "12" }, values.Take(7));
        }
    }

    /// <summary>The host's COPY, which the stand-in's command line lacks: a copy of the entity of the typed handle, in place.</summary>
    public static class HostCopy
    {
        [Autodesk.AutoCAD.Runtime.CommandMethod("COPY")]
        public static void Copy()
        {
            // The prompt is answered by the handle Run queued.
            var picked = Active.Editor.GetEntity("Select objects: ");
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Active.Database), OpenMode.ForWrite);
                // The clone of the picked entity is appended to model space unmoved, so the copy
                // lands on the original.
                var copy = (Entity)((Entity)tr.GetObject(picked.ObjectId, OpenMode.ForRead)).Clone();
                ms.AppendEntity(copy);
                tr.AddNewlyCreatedDBObject(copy, true);
                tr.Commit();
            }
        }
    }
}
