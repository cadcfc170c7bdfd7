using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using AcSmHost;
using Autodesk.AutoCAD.DatabaseServices;
using PELTELIN.CADD.Civil3D.Core;

namespace SheetSetOrganizerCore.Tests
{
    /// <summary>A project folder (a _meta_info folder with its properties file, a roadway sheet set with three sheets in
    /// two subsets) and the organizer window opened on it by the SheetSetOrganizerCore command through acad's dispatch.
    /// The sheet-set file list the organizer reads (067's GetSheetSetFilesList) upper-cases every path, which a
    /// case-sensitive file system only finds when the path is upper case already: the project lies in an upper-case
    /// folder at the root of the file system, and the sheet set file roadway.dst (found by the "*.dst" searches) is
    /// also reached as ROADWAY.DST (a link).</summary>
    public class Organizer : IDisposable
    {
        public readonly string Root = "/SSO215-" + Guid.NewGuid().ToString("N").ToUpperInvariant();
        public readonly StringWriter Output = new StringWriter();
        public MainMenu Form => SheetSetOrganizerCore.mainForm;
        public string Dst => Path.Combine(Root, "ROADWAY", "roadway.dst");
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SheetSetOrganizerCore.dll");

        public Organizer()
        {
            Directory.CreateDirectory(Path.Combine(Root, "_meta_info"));
            File.WriteAllText(Path.Combine(Root, "_meta_info", "ProjectProperties.xml"), "<ProjectProperties />");
            Directory.CreateDirectory(Path.Combine(Root, "ROADWAY"));
            Directory.CreateDirectory(Path.Combine(Root, "dwg"));
            MakeSheetSet(Dst, Root);
            using (var ln = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("ln") { Arguments = "-s roadway.dst \"" + Path.Combine(Root, "ROADWAY", "ROADWAY.DST") + "\"", UseShellExecute = false }))
                ln.WaitForExit();
        }

        /// <summary>The drawing of a sheet: a path with a backslash before its file name, as the extractor cuts it.
        /// Under MONO_IOMAP=all a stream opens it as dwg/PLANRDn.dwg while File.Exists looks for the literal name,
        /// so the drawing (one paper space layout named after the sheet) is made at both (the literal by cp).</summary>
        private static string MakeDrawing(string root, string number, string layoutName)
        {
            string path = Path.Combine(root, "dwg", "PLANRD" + number + ".dwg");
            using (var db = new Database(true, true))
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead);
                foreach (ObjectId id in bt)
                {
                    var btr = (BlockTableRecord)tr.GetObject(id, OpenMode.ForRead);
                    if (btr.Name.Equals(BlockTableRecord.PaperSpace, StringComparison.OrdinalIgnoreCase))
                        ((Layout)tr.GetObject(btr.LayoutId, OpenMode.ForWrite)).LayoutName = layoutName;
                }
                tr.Commit();
                db.SaveAs(path, DwgVersion.Current);
            }
            string windowsStyle = root + "/dwg\\PLANRD" + number + ".dwg";
            using (var cp = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("cp") { Arguments = "\"" + path + "\" \"" + windowsStyle + "\"", UseShellExecute = false }))
                cp.WaitForExit();
            return windowsStyle;
        }

        public void Dispose()
        {
            Form?.Dispose();
            using (var rm = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("rm") { Arguments = "-rf \"" + Root + "\"", UseShellExecute = false }))
                rm.WaitForExit();
        }

        public static void MakeSheetSet(string file, string root)
        {
            const int SheetProperty = 2;
            var db = SheetSetStore.Create(file, null, true);
            db.Lock();
            db.SheetSet.Name = "Roadway";
            var roadway = new SmNode("AcSmSubset") { Name = "Roadway Plans" };
            var lighting = new SmNode("AcSmSubset") { Name = "Lighting Plans" };
            db.SheetSet.Insert(roadway, null);
            db.SheetSet.Insert(lighting, null);
            foreach (var (subset, number, title) in new[] { (roadway, "1", "KEY SHEET"), (roadway, "2", "TYPICAL SECTION"), (lighting, "3", "LIGHTING PLAN") })
            {
                var sheet = new SmNode("AcSmSheet")
                {
                    Name = number + " " + title, Number = number, Title = title,
                    LayoutFileName = MakeDrawing(root, number, title), LayoutName = title,
                };
                subset.Insert(sheet, null);
                sheet.SetProperty("County1", new SmProperty { Flags = SheetProperty, Value = "LEON" });
            }
            db.Unlock(true);
            SheetSetStore.Close(db);
        }

        /// <summary>Runs the command (the window opens modeless) and opens the project as a recent project.</summary>
        public ModalDriver Open()
        {
            var session = new AcadSession(new StringReader("NETLOAD " + Plugin + "\nSheetSetOrganizerCore"), Output);
            session.Run();
            if (session.LastError != null) throw session.LastError;
            var driver = new ModalDriver();
            ModalDriver.Call(Form, "OpenRecentProject", Root);
            return driver;
        }

        /// <summary>Checks every sheet set and clicks the project node of the components tree (selecting all components),
        /// so the grid lists every sheet.</summary>
        public void ShowAllSheets()
        {
            ModalDriver.Call(Form, "btnSelectAllSheetSets_Click", null, EventArgs.Empty);
            var tree = ModalDriver.Field<TreeView>(Form, "treeViewComponents");
            var project = tree.Nodes[0];
            ModalDriver.Call(Form, "treeViewComponments_NodeMouseClick", tree, new TreeNodeMouseClickEventArgs(project, MouseButtons.Left, 1, 0, 0));
        }

        /// <summary>Selects the grid rows of the given sheet numbers.</summary>
        public void Select(params string[] numbers)
        {
            Grid.ClearSelection();
            foreach (DataGridViewRow row in Grid.Rows)
                if (numbers.Contains(((ECSO_SheetData)row.DataBoundItem).SheetNumber)) row.Selected = true;
        }

        /// <summary>The sheets of the sheet-set file as saved: (subset, number, name, title) in order.</summary>
        public List<(string subset, string number, string name, string title)> SavedSheets()
        {
            var db = SheetSetStore.Open(Dst, false);
            try
            {
                return db.SheetSet.Children.SelectMany(sub => sub.Children.Select(sh => (sub.Name, sh.Number, sh.Name, sh.Title))).ToList();
            }
            finally { SheetSetStore.Close(db); }
        }

        public DataGridView Grid => Form.dataGridViewSheets;
        public List<ECSO_SheetData> Rows => (List<ECSO_SheetData>)Grid.DataSource;
    }
}
