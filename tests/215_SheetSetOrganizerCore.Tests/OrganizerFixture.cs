using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Acad;
using AcSmHost;
using PELTELIN.CADD.Civil3D.Core;

namespace SheetSetOrganizerCore.Tests
{
    /// <summary>A project folder (a _meta_info folder with its properties file, a roadway sheet set with three sheets in
    /// two subsets) and the organizer window opened on it by the SheetSetOrganizerCore command through acad's dispatch.</summary>
    public class Organizer : IDisposable
    {
        public readonly string Root = Path.Combine(Path.GetTempPath(), "sso215-" + Guid.NewGuid().ToString("N"));
        public readonly StringWriter Output = new StringWriter();
        public MainMenu Form => SheetSetOrganizerCore.mainForm;
        public string Dst => Path.Combine(Root, "roadway", "roadway.dst");
        private static string Plugin => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SheetSetOrganizerCore.dll");

        public Organizer()
        {
            Directory.CreateDirectory(Path.Combine(Root, "_meta_info"));
            File.WriteAllText(Path.Combine(Root, "_meta_info", "ProjectProperties.xml"), "<ProjectProperties />");
            Directory.CreateDirectory(Path.Combine(Root, "roadway"));
            MakeSheetSet(Dst);
        }

        public void Dispose()
        {
            Form?.Dispose();
            Directory.Delete(Root, true);
        }

        public static void MakeSheetSet(string file)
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
                    LayoutFileName = @"C:\proj\roadway\PLANRD" + number + ".dwg", LayoutName = title,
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

        public DataGridView Grid => Form.dataGridViewSheets;
        public List<ECSO_SheetData> Rows => (List<ECSO_SheetData>)Grid.DataSource;
    }
}
