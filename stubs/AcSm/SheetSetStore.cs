// Part of the sheet-set stand-in (AcSm.Host): the sheet set manager's open databases, one per file. Creating
// writes a new file (from the template database when one is named and exists); opening reads one; closing
// releases its lock without writing. File names are matched ignoring case, as on the host's file system.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace AcSmHost
{
    /// <summary>
    /// Open databases are kept in one static dictionary for the whole process, keyed by full path
    /// ignoring case, where the library's manager is a COM object inside AutoCAD. Open first
    /// resolves the name against existing files ignoring case, so a differently cased name reaches
    /// the same file even on a case-sensitive file system.
    /// </summary>
    public static class SheetSetStore
    {
        private static readonly Dictionary<string, SmDatabase> open = new Dictionary<string, SmDatabase>(StringComparer.OrdinalIgnoreCase);

        private static string Key(string fileName) => Path.GetFullPath(fileName);

        public static SmDatabase Create(string fileName, string templateFileName, bool alwaysCreate)
        {
            if (File.Exists(fileName) && !alwaysCreate)
                throw new COMException("The sheet set file already exists: " + fileName, unchecked((int)0x80070050));
            string folder = Path.GetDirectoryName(Path.GetFullPath(fileName));
            if (!Directory.Exists(folder))
                throw new COMException("The folder does not exist: " + folder, unchecked((int)0x80070003));
            SmDatabase db;
            if (!string.IsNullOrEmpty(templateFileName) && File.Exists(templateFileName))
            {
                File.Copy(templateFileName, fileName, true);
                db = SmDatabase.Load(fileName);
            }
            else
            {
                db = SmDatabase.New(fileName);
                db.Save();
            }
            open[Key(fileName)] = db;
            return db;
        }

        /// <summary>The existing file whose path matches ignoring case (the path itself when none does).</summary>
        public static string Resolve(string fileName)
        {
            if (File.Exists(fileName)) return fileName;
            string full = Path.GetFullPath(fileName);
            string current = Path.GetPathRoot(full);
            foreach (string part in full.Substring(current.Length).Split(Path.DirectorySeparatorChar))
            {
                if (part.Length == 0) continue;
                string exact = Path.Combine(current, part);
                if (Directory.Exists(exact) || File.Exists(exact)) { current = exact; continue; }
                if (!Directory.Exists(current)) return fileName;
                string match = null;
                foreach (string entry in Directory.EnumerateFileSystemEntries(current))
                    if (string.Equals(Path.GetFileName(entry), part, StringComparison.OrdinalIgnoreCase)) { match = entry; break; }
                if (match == null) return fileName;
                current = match;
            }
            return current;
        }

        public static SmDatabase Open(string fileName, bool failIfAlreadyOpen)
        {
            fileName = Resolve(fileName);
            if (open.TryGetValue(Key(fileName), out var db))
            {
                if (failIfAlreadyOpen) throw new COMException("The sheet set is already open: " + fileName, unchecked((int)0x80004005));
                return db;
            }
            if (!File.Exists(fileName)) throw new COMException("The sheet set file does not exist: " + fileName, unchecked((int)0x80070002));
            db = SmDatabase.Load(fileName);
            open[Key(fileName)] = db;
            return db;
        }

        public static void Close(SmDatabase db)
        {
            if (db == null) return;
            db.Release();
            open.Remove(Key(db.FileName));
        }

        public static bool IsOpen(string fileName) => open.ContainsKey(Key(fileName));
    }
}
