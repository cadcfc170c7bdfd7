// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database (continued): loading a line type from a line type file
// (.lin: "*NAME,description" lines, each followed by its pattern line). The file is looked for as given, then in the
// drawing's folder, the working folder and the support folders the environment variable ACAD lists (';'-separated).
// A name "*" loads every line type of the file; one already in the drawing throws eDuplicateRecordName.
using System;
using System.IO;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        public void LoadLineTypeFile(string ltName, string filename)
        {
            string file = FindSupportFile(filename)
                ?? throw new Runtime.Exception(Runtime.ErrorStatus.FileNotFound, "eFileNotFound: " + filename);
            var lines = File.ReadAllLines(file);
            var table = (LinetypeTable)linetypeTable;
            bool found = false;
            for (int i = 0; i < lines.Length; i++)
            {
                var line = lines[i].Trim();
                if (!line.StartsWith("*")) continue;
                int comma = line.IndexOf(',');
                string name = (comma < 0 ? line.Substring(1) : line.Substring(1, comma - 1)).Trim();
                if (ltName != "*" && !string.Equals(name, ltName, StringComparison.OrdinalIgnoreCase)) continue;
                found = true;
                if (table.Has(name))
                {
                    if (ltName == "*") continue;
                    throw new Runtime.Exception(Runtime.ErrorStatus.DuplicateRecordName, "eDuplicateRecordName: " + name);
                }
                var record = new LinetypeTableRecord { Name = name, AsciiDescription = comma < 0 ? "" : line.Substring(comma + 1).Trim() };
                table.Add(record);
            }
            if (!found) throw new Runtime.Exception(Runtime.ErrorStatus.UndefinedLineType, "eUndefinedLineType: " + ltName);
        }

        private string FindSupportFile(string filename)
        {
            if (File.Exists(filename)) return Path.GetFullPath(filename);
            var folders = new[] { string.IsNullOrEmpty(Filename) ? null : Path.GetDirectoryName(Path.GetFullPath(Filename)), Directory.GetCurrentDirectory() }
                .Concat((Environment.GetEnvironmentVariable("ACAD") ?? "").Split(';'));
            return folders.Where(f => !string.IsNullOrWhiteSpace(f)).Select(f => Path.Combine(f.Trim(), filename)).FirstOrDefault(File.Exists);
        }
    }
}
