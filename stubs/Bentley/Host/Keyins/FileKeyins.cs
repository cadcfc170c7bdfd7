// Stand-in host key-ins for the design file: "file new <path>" (create, save and open), "file open <path>",
// "file save", "file saveas <path>", "file close", "file property <Author|Editor|RevisionNumber> <value>".
using System;
using System.IO;

namespace Bentley.Host.Keyins
{
    /// <summary>
    /// Creates, opens, saves and closes the host's active design file. Each save first increases
    /// RevisionCount and stamps the current time and user. Creating, opening or saving under a new
    /// path activates the file, so the design-file events fire. Unquote trims spaces, then any
    /// quote characters at either end.
    /// </summary>
    internal static class FileKeyins
    {
        [HostKeyin("file new")]
        private static void New(string unparsed)
        {
            DesignData design = DesignData.CreateNew(Path.GetFullPath(Unquote(unparsed)));
            design.Author = Environment.UserName;
            Save(design);
            HostRuntime.Activate(design);
            HostRuntime.Print("Design file created: " + design.Path);
        }

        [HostKeyin("file open")]
        private static void Open(string unparsed)
        {
            DesignData design = DesignFileFormat.Load(Unquote(unparsed));
            HostRuntime.Activate(design);
            HostRuntime.Print("Design file opened: " + design.Path + " (" + design.Models.Count + " models, " + design.Levels.Count + " levels)");
        }

        [HostKeyin("file save")]
        private static void SaveActive(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            Save(HostRuntime.ActiveDesign);
            HostRuntime.Print("Design file saved: " + HostRuntime.ActiveDesign.Path);
        }

        [HostKeyin("file saveas")]
        private static void SaveAs(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            HostRuntime.ActiveDesign.Path = Path.GetFullPath(Unquote(unparsed));
            Save(HostRuntime.ActiveDesign);
            HostRuntime.Activate(HostRuntime.ActiveDesign);
            HostRuntime.Print("Design file saved: " + HostRuntime.ActiveDesign.Path);
        }

        [HostKeyin("file close")]
        private static void Close(string unparsed)
        {
            HostRuntime.Activate(null);
            HostRuntime.Print("Design file closed");
        }

        [HostKeyin("file property")]
        private static void Property(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            var words = KeyinDispatcher.SplitArguments(unparsed);
            string value = words.Count > 1 ? words[1] : string.Empty;
            switch (words.Count > 0 ? words[0].ToLowerInvariant() : string.Empty)
            {
                case "author": HostRuntime.ActiveDesign.Author = value; break;
                case "editor": HostRuntime.ActiveDesign.Editor = value; break;
                case "revisionnumber": HostRuntime.ActiveDesign.RevisionNumber = value; break;
                default: HostRuntime.Print("file property: Author, Editor or RevisionNumber expected"); return;
            }
            HostRuntime.Print("File property " + words[0] + " = " + value);
        }

        internal static void Save(DesignData design)
        {
            design.RevisionCount++;
            design.DateLastSaved = DateTime.Now;
            design.LastSavedBy = Environment.UserName;
            DesignFileFormat.Save(design, design.Path);
        }

        internal static string Unquote(string text)
        {
            return text.Trim().Trim('"');
        }
    }
}
