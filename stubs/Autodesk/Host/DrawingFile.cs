// Plumbing of the Autodesk host stand-in (no host API): the stand-in's own plain drawing file, a text file of
// lines (whatever its extension, .dwg included):
//   AUTODESK-HOST-DRAWING 1
//   H <name>=<value>                       header value
//   T <table>=<handle>                     the database's tables (BlockTable, LayerTable, ..., NamedObjects)
//   O <handle>\t<type>\t<owner handle>\t<dictionary key>   an object, followed by its
//   P <property>=<value>                   saved properties (see ObjectState)
//   X <typed value>                        extended data, in order
// Handles are hexadecimal; a typed value is "<code>:<kind>:<value>" (kinds s h i l d b p q o H y n); values
// escape backslash, tab and line breaks.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace AutodeskHost
{
    public static class DrawingFile
    {
        public const string Magic = "AUTODESK-HOST-DRAWING 1";
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        private const char ListSep = '\u001f';

        internal static bool IsPlain(Type t) =>
            t == typeof(string) || t.IsPrimitive || t.IsEnum || t == typeof(Point3d) || t == typeof(Point2d)
            || t == typeof(Vector3d) || t == typeof(Color) || t == typeof(ObjectId) || t == typeof(ResultBuffer);

        /// <summary>
        /// Even for a .dwg path this writes the text format, where AutoCAD saves a binary DWG file,
        /// so AutoCAD itself would not open the result.
        /// </summary>
        public static void Save(Database db, string path)
        {
            var sb = new StringBuilder();
            sb.Append(Magic).Append('\n');
            foreach (var h in db.header.OrderBy(k => k.Key, StringComparer.Ordinal))
                sb.Append("H ").Append(h.Key).Append('=').Append(Escape(h.Value)).Append('\n');
            void Table(string name, DBObject t) { if (t != null) sb.Append("T ").Append(name).Append('=').Append(t.Handle).Append('\n'); }
            Table("BlockTable", db.blockTable); Table("LayerTable", db.layerTable); Table("LinetypeTable", db.linetypeTable);
            Table("TextStyleTable", db.textStyleTable); Table("RegAppTable", db.regAppTable); Table("NamedObjects", db.namedObjects);
            sb.Append("N ").Append(db.nextHandle.ToString("X", Inv)).Append('\n');
            foreach (var o in db.objects.Values.OrderBy(o => o.handle))
            {
                if (o.erased) continue;
                sb.Append("O ").Append(o.Handle).Append('\t').Append(o.GetType().FullName).Append('\t')
                  .Append(o.owner == null ? "0" : o.owner.Handle.ToString()).Append('\t').Append(Escape(o.ownerKey ?? "")).Append('\n');
                foreach (var p in ObjectState.SavedProperties(o.GetType()))
                {
                    var v = p.GetValue(o);
                    if (v == null) continue;
                    sb.Append("P ").Append(p.Name).Append('=').Append(Escape(Encode(v))).Append('\n');
                }
                foreach (var tv in o.xdata) sb.Append("X ").Append(Escape(EncodeTyped(tv))).Append('\n');
            }
            var dir = Path.GetDirectoryName(Path.GetFullPath(path));
            if (!string.IsNullOrEmpty(dir)) Directory.CreateDirectory(dir);
            File.WriteAllText(path, sb.ToString(), new UTF8Encoding(false));
        }

        public static void Load(Database db, string path)
        {
            if (!File.Exists(path))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.FileNotFound, "eFileNotFound: " + path);
            var lines = File.ReadAllLines(path);
            // A file must start with the Magic line, so a drawing that AutoCAD saved as DWG, which
            // AutoCAD would open, is refused here with eInvalidDwgVersion.
            if (lines.Length == 0 || lines[0].Trim() != Magic)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidDwgVersion, "eInvalidDwgVersion: " + path + " is no drawing of this host");

            db.Clear();
            var entries = new List<(DBObject obj, long owner, string key, List<(string, string)> props, List<string> xdata)>();
            var tables = new Dictionary<string, long>();
            long next = 1;
            (DBObject obj, long owner, string key, List<(string, string)> props, List<string> xdata) cur = default;
            for (int i = 1; i < lines.Length; i++)
            {
                string line = lines[i];
                if (line.Length < 2) continue;
                string body = line.Substring(2);
                switch (line[0])
                {
                    case 'H': { int eq = body.IndexOf('='); db.header[body.Substring(0, eq)] = Unescape(body.Substring(eq + 1)); break; }
                    case 'T': { int eq = body.IndexOf('='); tables[body.Substring(0, eq)] = Hex(body.Substring(eq + 1)); break; }
                    case 'N': next = Hex(body); break;
                    case 'O':
                        {
                            var f = body.Split('\t');
                            var type = FindType(f[1]) ?? throw new InvalidDataException("Unknown object type in drawing: " + f[1]);
                            var obj = (DBObject)Activator.CreateInstance(type, true);
                            obj.database = db;
                            obj.handle = Hex(f[0]);
                            db.objects[obj.handle] = obj;
                            cur = (obj, Hex(f[2]), f.Length > 3 && f[3].Length > 0 ? Unescape(f[3]) : null, new List<(string, string)>(), new List<string>());
                            entries.Add(cur);
                            break;
                        }
                    case 'P': { int eq = body.IndexOf('='); cur.props.Add((body.Substring(0, eq), Unescape(body.Substring(eq + 1)))); break; }
                    case 'X': cur.xdata.Add(Unescape(body)); break;
                }
            }
            db.nextHandle = Math.Max(next, db.objects.Keys.DefaultIfEmpty(0).Max() + 1);
            DBObject T(string n) => tables.TryGetValue(n, out var h) && db.objects.TryGetValue(h, out var o) ? o : null;
            db.blockTable = T("BlockTable"); db.layerTable = T("LayerTable"); db.linetypeTable = T("LinetypeTable");
            db.textStyleTable = T("TextStyleTable"); db.regAppTable = T("RegAppTable"); db.namedObjects = T("NamedObjects");

            ObjectState.Restoring = true;
            try
            {
                foreach (var e in entries)
                {
                    if (e.owner != 0 && db.objects.TryGetValue(e.owner, out var owner))
                    {
                        e.obj.owner = owner;
                        owner.owned.Add(e.obj);
                    }
                    e.obj.ownerKey = e.key;
                    var props = ObjectState.SavedProperties(e.obj.GetType()).ToDictionary(p => p.Name);
                    foreach (var (name, value) in e.props)
                        if (props.TryGetValue(name, out var p)) p.SetValue(e.obj, Decode(value, p.PropertyType, db));
                    e.obj.xdata = e.xdata.Select(x => DecodeTyped(x, db)).ToList();
                }
            }
            finally { ObjectState.Restoring = false; }
        }

        private static Type FindType(string name)
        {
            foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
            {
                var t = a.GetType(name, false);
                if (t != null) return t;
            }
            return null;
        }

        private static long Hex(string s) => long.Parse(s.Trim(), NumberStyles.HexNumber, Inv);

        internal static string Encode(object v)
        {
            switch (v)
            {
                case null: return "";
                case string s: return s;
                case bool b: return b ? "1" : "0";
                case double d: return d.ToString("R", Inv);
                case float f: return f.ToString("R", Inv);
                case Enum e: return e.ToString();
                case Point3d p: return Num(p.X) + "," + Num(p.Y) + "," + Num(p.Z);
                case Vector3d p: return Num(p.X) + "," + Num(p.Y) + "," + Num(p.Z);
                case Point2d p: return Num(p.X) + "," + Num(p.Y);
                case Color c: return c.ToString();
                case ObjectId id: return id.IsNull || id.Target.database == null ? "0" : id.Handle.ToString();
                case ResultBuffer rb: return string.Join(ListSep.ToString(), rb.AsArray().Select(EncodeTyped));
                case IFormattable f: return f.ToString(null, Inv);
                default: return v.ToString();
            }
        }

        private static string Num(double d) => d.ToString("R", Inv);

        internal static object Decode(string s, Type t, Database db)
        {
            if (t == typeof(string)) return s;
            if (t == typeof(bool)) return s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase);
            if (t.IsEnum) return Enum.Parse(t, s);
            if (t.IsPrimitive) return Convert.ChangeType(s, t, Inv);
            if (t == typeof(Point3d)) { var a = Nums(s); return new Point3d(a[0], a[1], a.Length > 2 ? a[2] : 0); }
            if (t == typeof(Vector3d)) { var a = Nums(s); return new Vector3d(a[0], a[1], a.Length > 2 ? a[2] : 0); }
            if (t == typeof(Point2d)) { var a = Nums(s); return new Point2d(a[0], a[1]); }
            if (t == typeof(Color)) return Color.Parse(s);
            if (t == typeof(ObjectId)) return s == "0" || s.Length == 0 ? ObjectId.Null : (db.objects.TryGetValue(Hex(s), out var o) ? o.ObjectId : ObjectId.Null);
            if (t == typeof(ResultBuffer)) return new ResultBuffer(s.Length == 0 ? new TypedValue[0] : s.Split(ListSep).Select(x => DecodeTyped(x, db)).ToArray());
            throw new InvalidDataException("Cannot read a value of type " + t);
        }

        private static double[] Nums(string s) => s.Split(',').Select(x => double.Parse(x, Inv)).ToArray();

        internal static string EncodeTyped(TypedValue tv)
        {
            string kind;
            switch (tv.Value)
            {
                case null: kind = "n"; break;
                case string _: kind = "s"; break;
                case short _: kind = "h"; break;
                case int _: kind = "i"; break;
                case long _: kind = "l"; break;
                case double _: kind = "d"; break;
                case bool _: kind = "b"; break;
                case Point3d _: kind = "p"; break;
                case Point2d _: kind = "q"; break;
                case ObjectId _: kind = "o"; break;
                case Handle _: kind = "H"; break;
                case byte[] _: kind = "y"; break;
                default: kind = "s"; break;
            }
            string value = tv.Value is byte[] bytes ? Convert.ToBase64String(bytes) : Encode(tv.Value);
            return tv.TypeCode.ToString(Inv) + ":" + kind + ":" + value;
        }

        internal static TypedValue DecodeTyped(string s, Database db)
        {
            int a = s.IndexOf(':'), b = s.IndexOf(':', a + 1);
            int code = int.Parse(s.Substring(0, a), Inv);
            string kind = s.Substring(a + 1, b - a - 1), v = s.Substring(b + 1);
            object value;
            switch (kind)
            {
                case "n": value = null; break;
                case "h": value = short.Parse(v, Inv); break;
                case "i": value = int.Parse(v, Inv); break;
                case "l": value = long.Parse(v, Inv); break;
                case "d": value = double.Parse(v, Inv); break;
                case "b": value = v == "1"; break;
                case "p": value = Decode(v, typeof(Point3d), db); break;
                case "q": value = Decode(v, typeof(Point2d), db); break;
                case "o": value = Decode(v, typeof(ObjectId), db); break;
                case "H": value = Handle.Parse(v); break;
                case "y": value = Convert.FromBase64String(v); break;
                default: value = v; break;
            }
            return new TypedValue(code, value);
        }

        private static string Escape(string s)
        {
            var sb = new StringBuilder(s.Length);
            foreach (char c in s)
            {
                switch (c)
                {
                    case '\\': sb.Append("\\\\"); break;
                    case '\n': sb.Append("\\n"); break;
                    case '\r': sb.Append("\\r"); break;
                    case '\t': sb.Append("\\t"); break;
                    default: sb.Append(c); break;
                }
            }
            return sb.ToString();
        }

        private static string Unescape(string s)
        {
            var sb = new StringBuilder(s.Length);
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if (c == '\\' && i + 1 < s.Length)
                {
                    char n = s[++i];
                    sb.Append(n == 'n' ? '\n' : n == 'r' ? '\r' : n == 't' ? '\t' : n);
                }
                else sb.Append(c);
            }
            return sb.ToString();
        }
    }
}
