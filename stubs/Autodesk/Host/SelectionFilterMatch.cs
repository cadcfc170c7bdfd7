// Plumbing of the Autodesk host stand-in (no host API): decides whether an entity passes a SelectionFilter.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.DatabaseServices;

namespace AutodeskHost
{
    /// <summary>
    /// Walks the filter list once, nesting a group at each opening operator, and requires every
    /// test at the top level to pass.
    /// </summary>
    internal static class SelectionFilterMatch
    {
        internal static bool Matches(Entity e, TypedValue[] filter)
        {
            int i = 0;
            return Group(e, filter, ref i, "and", null);
        }

        // Evaluates values up to the closing operator of the current group.
        private static bool Group(Entity e, TypedValue[] f, ref int i, string kind, string close)
        {
            var results = new List<bool>();
            while (i < f.Length)
            {
                var tv = f[i++];
                if (tv.TypeCode == (short)DxfCode.Operator)
                {
                    string op = Convert.ToString(tv.Value, CultureInfo.InvariantCulture).Trim().ToLowerInvariant();
                    if (close != null && op == close) break;
                    if (op.StartsWith("<"))
                    {
                        string k = op.Substring(1);
                        results.Add(Group(e, f, ref i, k, k + ">"));
                        continue;
                    }
                    throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput, "Bad filter operator " + op);
                }
                results.Add(Value(e, tv));
            }
            switch (kind)
            {
                case "or": return results.Any(r => r);
                case "not": return !results.All(r => r);
                case "xor": return results.Count(r => r) == 1;
                default: return results.All(r => r);
            }
        }

        private static bool Value(Entity e, TypedValue tv)
        {
            string s = Convert.ToString(tv.Value, CultureInfo.InvariantCulture);
            switch (tv.TypeCode)
            {
                case 0: return Wild(Autodesk.AutoCAD.Runtime.RXClass.GetClass(e.GetType()).DxfName, s);
                case 8: return Wild(e.Layer, s);
                case 2: return Wild(Convert.ToString(e.GetType().GetProperty("Name")?.GetValue(e), CultureInfo.InvariantCulture) ?? "", s);
                case 62: return e.Color.ColorIndex == Convert.ToInt32(tv.Value, CultureInfo.InvariantCulture);
                case 60: return (e.Visible ? 0 : 1) == Convert.ToInt32(tv.Value, CultureInfo.InvariantCulture);
                case 6: return Wild(e.Linetype, s);
                case 1001: return e.xdata.Any(x => x.TypeCode == 1001 && Wild(Convert.ToString(x.Value, CultureInfo.InvariantCulture), s));
                // The space code matches whatever its value here, while the host tells model space
                // from paper space.
                case 67: return true;
                case 410: return Wild(e.BlockName == BlockTableRecord.PaperSpace ? "Layout1" : "Model", s);
                default: return false;
            }
        }

        /// <summary>The host's wild cards: * any, ? one, # digit, @ letter, comma-separated alternatives, ~ negates.</summary>
        internal static bool Wild(string text, string pattern)
        {
            foreach (var alt in (pattern ?? "").Split(','))
            {
                bool neg = alt.StartsWith("~");
                string p = neg ? alt.Substring(1) : alt;
                // The host's wild cards . and [...] and its backquote escape are not known here
                // and match as plain characters.
                var rx = "^" + string.Concat(p.Select(c => c == '*' ? ".*" : c == '?' ? "." : c == '#' ? "[0-9]" : c == '@' ? "[A-Za-z]" : Regex.Escape(c.ToString()))) + "$";
                bool m = Regex.IsMatch(text ?? "", rx, RegexOptions.IgnoreCase);
                if (m != neg) return true;
            }
            return false;
        }
    }
}
