// Stand-in for the host's design-file storage: a plain text file of the stand-in's own format, one record a line,
// fields "key=value" split by tabs (\t, \n and \\ escaped in values):
//   design   author=… format=V8 revisions=3 activemodel=… …   (file properties, the model active when saved)
//   property name=Title value=…                       (further file properties)
//   level    id=64 name=Default
//   model    name=Default uor=10000 description=…
//   element  id=1 type=Line level=Default points=x,y,z;x,y,z [other values]   (belongs to the model above it)
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Bentley.GeometryNET;

namespace Bentley.Host
{
    public static class DesignFileFormat
    {
        public const string Header = "# design file (stand-in format)";
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public static void Save(DesignData design, string path)
        {
            StringBuilder text = new StringBuilder();
            text.AppendLine(Header);
            text.AppendLine(Record("design",
                "author", design.Author, "editor", design.Editor, "lastsavedby", design.LastSavedBy, "revision", design.RevisionNumber,
                "created", design.DateCreated.ToString("o", Inv), "saved", design.DateLastSaved.ToString("o", Inv),
                "plotted", design.DateLastPlotted.ToString("o", Inv), "format", design.Format, "originalformat", design.OriginalFormat,
                "revisions", design.RevisionCount.ToString(Inv), "editingtime", design.TotalEditingTime.ToString("c", Inv),
                "nextid", design.NextElementId.ToString(Inv),
                "activemodel", HostRuntime.ActiveModel != null && HostRuntime.ActiveModel.Design == design ? HostRuntime.ActiveModel.Name : design.ActiveModelName));
            foreach (KeyValuePair<string, string> property in design.Properties)
                text.AppendLine(Record("property", "name", property.Key, "value", property.Value));
            foreach (LevelData level in design.Levels)
                text.AppendLine(Record("level", "id", level.Id.ToString(Inv), "name", level.Name));
            foreach (ModelData model in design.Models)
            {
                text.AppendLine(Record("model", "name", model.Name, "uor", model.UorPerMaster.ToString("R", Inv), "description", model.Description, "type", model.Type, "is3d", model.Is3D ? "1" : "0", "cell", model.CanBePlacedAsCell ? "1" : "0", "celltype", model.CellType, "sheetname", model.SheetName, "sheetnumber", model.SheetNumber.ToString(Inv), "sheetform", model.SheetFormName, "sheetwidth", model.SheetWidth.ToString("R", Inv), "sheetheight", model.SheetHeight.ToString("R", Inv)));
                foreach (ElementData element in model.Elements)
                {
                    List<string> fields = new List<string> { "id", element.Id.ToString(Inv), "type", element.Type, "level", element.Level,
                        "points", string.Join(";", element.Points.Select(p => p.X.ToString("R", Inv) + "," + p.Y.ToString("R", Inv) + "," + p.Z.ToString("R", Inv))) };
                    foreach (KeyValuePair<string, string> value in element.Values)
                    {
                        fields.Add(value.Key);
                        fields.Add(value.Value);
                    }
                    text.AppendLine(Record("element", fields.ToArray()));
                }
            }
            File.WriteAllText(path, text.ToString());
        }

        public static DesignData Load(string path)
        {
            string[] lines = File.ReadAllLines(path);
            // Only files that Save wrote pass this check: a real binary DGN file lacks the header
            // line and is refused with InvalidDataException, where the host would open it.
            if (lines.Length == 0 || lines[0] != Header)
                throw new InvalidDataException(path + " is not a design file");
            DesignData design = new DesignData { Path = Path.GetFullPath(path) };
            ModelData model = null;
            foreach (string line in lines.Skip(1))
            {
                if (line.Length == 0) continue;
                string[] parts = line.Split('\t');
                Dictionary<string, string> f = new Dictionary<string, string>();
                foreach (string part in parts.Skip(1))
                {
                    int eq = part.IndexOf('=');
                    f[part.Substring(0, eq)] = Unescape(part.Substring(eq + 1));
                }
                switch (parts[0])
                {
                    case "design":
                        design.Author = f["author"]; design.Editor = f["editor"]; design.LastSavedBy = f["lastsavedby"];
                        design.RevisionNumber = f["revision"];
                        design.DateCreated = DateTime.Parse(f["created"], Inv, DateTimeStyles.RoundtripKind);
                        design.DateLastSaved = DateTime.Parse(f["saved"], Inv, DateTimeStyles.RoundtripKind);
                        design.DateLastPlotted = DateTime.Parse(f["plotted"], Inv, DateTimeStyles.RoundtripKind);
                        design.Format = f["format"]; design.OriginalFormat = f["originalformat"];
                        design.RevisionCount = int.Parse(f["revisions"], Inv);
                        design.TotalEditingTime = TimeSpan.ParseExact(f["editingtime"], "c", Inv);
                        design.NextElementId = long.Parse(f["nextid"], Inv);
                        if (f.ContainsKey("activemodel")) design.ActiveModelName = f["activemodel"];
                        break;
                    case "property":
                        design.Properties[f["name"]] = f["value"];
                        break;
                    case "level":
                        design.Levels.Add(new LevelData { Id = int.Parse(f["id"], Inv), Name = f["name"] });
                        break;
                    case "model":
                        model = design.AddModel(f["name"]);
                        model.UorPerMaster = double.Parse(f["uor"], Inv);
                        if (f.ContainsKey("description")) model.Description = f["description"];
                        if (f.ContainsKey("type")) model.Type = f["type"];
                        if (f.ContainsKey("is3d")) model.Is3D = f["is3d"] == "1";
                        if (f.ContainsKey("cell")) model.CanBePlacedAsCell = f["cell"] == "1";
                        if (f.ContainsKey("celltype")) model.CellType = f["celltype"];
                        if (f.ContainsKey("sheetname") && f["sheetname"].Length > 0) model.SheetName = f["sheetname"];
                        if (f.ContainsKey("sheetnumber")) model.SheetNumber = uint.Parse(f["sheetnumber"], Inv);
                        if (f.ContainsKey("sheetform")) model.SheetFormName = f["sheetform"];
                        if (f.ContainsKey("sheetwidth")) model.SheetWidth = double.Parse(f["sheetwidth"], Inv);
                        if (f.ContainsKey("sheetheight")) model.SheetHeight = double.Parse(f["sheetheight"], Inv);
                        break;
                    case "element":
                        ElementData element = new ElementData { Id = long.Parse(f["id"], Inv), Type = f["type"], Level = f["level"], Model = model };
                        foreach (string point in f["points"].Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                        {
                            double[] xyz = point.Split(',').Select(v => double.Parse(v, Inv)).ToArray();
                            element.Points.Add(new DPoint3d(xyz[0], xyz[1], xyz[2]));
                        }
                        foreach (KeyValuePair<string, string> value in f.Where(v => v.Key != "id" && v.Key != "type" && v.Key != "level" && v.Key != "points"))
                            element.Values[value.Key] = value.Value;
                        model.Elements.Add(element);
                        break;
                }
            }
            return design;
        }

        private static string Record(string kind, params string[] keyValues)
        {
            StringBuilder line = new StringBuilder(kind);
            for (int i = 0; i < keyValues.Length; i += 2)
                line.Append('\t').Append(keyValues[i]).Append('=').Append(Escape(keyValues[i + 1] ?? string.Empty));
            return line.ToString();
        }

        private static string Escape(string value)
        {
            return value.Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\n", "\\n").Replace("\r", "\\r");
        }

        private static string Unescape(string value)
        {
            StringBuilder result = new StringBuilder();
            for (int i = 0; i < value.Length; i++)
            {
                if (value[i] == '\\' && i + 1 < value.Length)
                {
                    char c = value[++i];
                    result.Append(c == 't' ? '\t' : c == 'n' ? '\n' : c == 'r' ? '\r' : c);
                }
                else
                    result.Append(value[i]);
            }
            return result.ToString();
        }
    }
}
