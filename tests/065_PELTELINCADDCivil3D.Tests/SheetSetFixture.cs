using System;
using System.Diagnostics;
using System.IO;
using AcSmHost;

namespace PELTELIN.CADD.Civil3D.Tests
{
    /// <summary>A work folder as the working folder, and sheet-set files made in it through the sheet-set components.</summary>
    public class WorkFolder : IDisposable
    {
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "c3d065-" + Guid.NewGuid().ToString("N"));
        private readonly string oldCwd = Environment.CurrentDirectory;

        public WorkFolder()
        {
            Directory.CreateDirectory(Dir);
            Environment.CurrentDirectory = Dir;
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = oldCwd;
            Shell("rm", "-rf", Dir);
        }

        /// <summary>A fixed Windows path as the file below the work folder a stream opens under MONO_IOMAP=all;
        /// its folder is made, and, for File/Directory.Exists, which look for the literal name, that name too.</summary>
        public string Local(string windowsPath, bool literalFolder = false)
        {
            string path = Path.Combine(Dir, windowsPath.Replace('\\', '/'));
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            if (literalFolder) Shell("mkdir", "-p", Path.Combine(Dir, Path.GetDirectoryName(path).Substring(Dir.Length + 1).Replace('/', '\\')));
            return path;
        }

        /// <summary>Runs a file command outside this process (a managed call would map a literal backslash name).</summary>
        private static void Shell(string command, params string[] arguments)
        {
            using (var p = Process.Start(new ProcessStartInfo(command) { Arguments = string.Join(" ", Array.ConvertAll(arguments, a => "\"" + a + "\"")), UseShellExecute = false }))
                p.WaitForExit();
        }

        /// <summary>Gives a file made at Local(windowsPath) its literal name too (a managed copy would be mapped).</summary>
        public void Literal(string windowsPath)
        {
            Shell("cp", Local(windowsPath), Path.Combine(Dir, windowsPath));
        }

        /// <summary>A sheet set with a "Roadway Plans" subset holding sheet 1 (layout "1 ROADWAY PLANS" of a drawing) and
        /// a "Lighting Plans" subset; per-sheet property FPID1 and sheet-set property Owner on the set, County1 on the
        /// sheet (written through the sheet-set engine: the part's PropertyFlags is an embedded type of its own).</summary>
        public static void MakeSheetSet(string file)
        {
            const int SheetSetProperty = 1, SheetProperty = 2;
            var db = SheetSetStore.Create(file, null, true);
            db.Lock();
            var set = db.SheetSet;
            set.Name = "Roadway";
            set.SetProperty("FPID1", new SmProperty { Flags = SheetProperty, Value = "" });
            set.SetProperty("Owner", new SmProperty { Flags = SheetSetProperty, Value = "District 5" });
            var roadway = new SmNode("AcSmSubset") { Name = "Roadway Plans" };
            set.Insert(roadway, null);
            set.Insert(new SmNode("AcSmSubset") { Name = "Lighting Plans" }, null);
            var sheet = new SmNode("AcSmSheet")
            {
                Name = "PLAN 1", Desc = "first plan", Number = "1", Title = "ROADWAY PLAN",
                LayoutFileName = @"C:\proj\roadway\PLANRD1.dwg", LayoutName = "1 ROADWAY PLANS",
            };
            roadway.Insert(sheet, null);
            sheet.SetProperty("County1", new SmProperty { Flags = SheetProperty, Value = "LEON" });
            db.Unlock(true);
            SheetSetStore.Close(db);
        }

        /// <summary>An empty sheet set with one subset.</summary>
        public static void MakeEmptySheetSet(string file)
        {
            var db = SheetSetStore.Create(file, null, true);
            db.Lock();
            db.SheetSet.Insert(new SmNode("AcSmSubset") { Name = "Roadway Plans" }, null);
            db.Unlock(true);
            SheetSetStore.Close(db);
        }
    }
}
