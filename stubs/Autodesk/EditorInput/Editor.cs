// Stand-in for Autodesk.AutoCAD.EditorInput.Editor: a document's command line. Messages are printed; each
// prompt prints its message and reads the next input line (the rest of a typed command line first). An empty
// line is Enter; "*Cancel*" or the end of input cancels. Points are typed "x,y[,z]", entities by handle
// (as LIST prints them; a point may follow the handle, "1A2 10,20", where the entity was picked), selections as handles or ALL until an empty line; SelectAll filters the current space.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using AutodeskHost;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        internal Editor(Document document) { Document = document; }

        public Document Document { get; }
        public Matrix3d CurrentUserCoordinateSystem { get; set; } = Matrix3d.Identity;

        private ViewTableRecord currentView = new ViewTableRecord();
        private ObjectId[] impliedSelection = new ObjectId[0];

        /// <summary>A copy of the drawing's current view; SetCurrentView makes a view current.</summary>
        public ViewTableRecord GetCurrentView() => currentView.CopyView();
        public void SetCurrentView(ViewTableRecord value) => currentView = value.CopyView();

        /// <summary>The pickfirst selection (objects selected before a command).</summary>
        public void SetImpliedSelection(ObjectId[] selectedObjects) => impliedSelection = (ObjectId[])(selectedObjects ?? new ObjectId[0]).Clone();

        public void WriteMessage(string message) => HostConsole.Write(message);
        public void WriteMessage(string message, params object[] parameter) => HostConsole.Write(string.Format(message, parameter));

        /// <summary>The stand-in draws nothing, so a regeneration only has to be asked for.</summary>
        public void Regen() => AutodeskHost.Display.Regen(Document.Database);
        public void UpdateScreen() { }
        public void UpdateTiledViewportsFromDatabase() { }

        private static bool IsCancel(string s) => s == null || s.Equals("*Cancel*", StringComparison.OrdinalIgnoreCase) || s == "^C";

        /// <summary>Reads one answer; returns false with the result to give when the prompt ends without a value.</summary>
        private static bool Read(PromptOptions o, out string text, out PromptResult early)
        {
            text = HostConsole.Prompt(o.FullMessage);
            early = null;
            if (IsCancel(text)) { early = new PromptResult(PromptStatus.Cancel, ""); return false; }
            var kw = o.Keywords.Match(text.Trim());
            if (kw != null) { early = new PromptResult(PromptStatus.Keyword, kw); return false; }
            return true;
        }

        public PromptResult GetString(string message) => GetString(new PromptStringOptions(message));

        public PromptResult GetString(PromptStringOptions options)
        {
            if (!Read(options, out var text, out var early)) return early;
            if (text.Length == 0) return new PromptResult(options.UseDefaultValue ? PromptStatus.OK : PromptStatus.OK, options.UseDefaultValue ? options.DefaultValue : "");
            if (!options.AllowSpaces) text = text.Trim().Split(' ')[0];
            return new PromptResult(PromptStatus.OK, text);
        }

        public PromptResult GetKeywords(string message, params string[] globalKeywords)
        {
            var o = new PromptKeywordOptions(message);
            foreach (var k in globalKeywords) o.Keywords.Add(k);
            return GetKeywords(o);
        }

        public PromptResult GetKeywords(PromptKeywordOptions options)
        {
            while (true)
            {
                if (!Read(options, out var text, out var early))
                    return early.Status == PromptStatus.Keyword ? new PromptResult(PromptStatus.OK, early.StringResult) : early;
                if (text.Length == 0)
                {
                    if (!string.IsNullOrEmpty(options.Keywords.Default)) return new PromptResult(PromptStatus.OK, options.Keywords.Default);
                    if (options.AllowNone) return new PromptResult(PromptStatus.None, "");
                }
                HostConsole.WriteLine("Invalid option keyword.");
            }
        }

        public PromptIntegerResult GetInteger(string message) => GetInteger(new PromptIntegerOptions(message));

        public PromptIntegerResult GetInteger(PromptIntegerOptions options)
        {
            while (true)
            {
                if (!Read(options, out var text, out var early)) return new PromptIntegerResult(early.Status, early.StringResult, 0);
                if (text.Trim().Length == 0)
                {
                    if (options.UseDefaultValue) return new PromptIntegerResult(PromptStatus.OK, "", options.DefaultValue);
                    if (options.AllowNone) return new PromptIntegerResult(PromptStatus.None, "", 0);
                }
                else if (int.TryParse(text.Trim(), NumberStyles.Integer, Inv, out int v))
                {
                    if (v < 0 && !options.AllowNegative) HostConsole.WriteLine("Value must be positive.");
                    else if (v == 0 && !options.AllowZero) HostConsole.WriteLine("Value must not be zero.");
                    else if (v < options.LowerLimit || v > options.UpperLimit) HostConsole.WriteLine("Value out of range.");
                    else return new PromptIntegerResult(PromptStatus.OK, text, v);
                    continue;
                }
                HostConsole.WriteLine("Requires an integer value.");
            }
        }

        public PromptDoubleResult GetDouble(string message) => GetDouble(new PromptDoubleOptions(message));

        public PromptDoubleResult GetDouble(PromptDoubleOptions options)
        {
            while (true)
            {
                if (!Read(options, out var text, out var early)) return new PromptDoubleResult(early.Status, early.StringResult, 0);
                if (text.Trim().Length == 0)
                {
                    if (options.UseDefaultValue) return new PromptDoubleResult(PromptStatus.OK, "", options.DefaultValue);
                    if (options.AllowNone) return new PromptDoubleResult(PromptStatus.None, "", 0);
                }
                else if (double.TryParse(text.Trim(), NumberStyles.Float, Inv, out double v))
                {
                    if (v < 0 && !options.AllowNegative) HostConsole.WriteLine("Value must be positive.");
                    else if (v == 0 && !options.AllowZero) HostConsole.WriteLine("Value must not be zero.");
                    else return new PromptDoubleResult(PromptStatus.OK, text, v);
                    continue;
                }
                HostConsole.WriteLine("Requires numeric value.");
            }
        }

        public PromptPointResult GetPoint(string message) => GetPoint(new PromptPointOptions(message));

        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            while (true)
            {
                if (!Read(options, out var text, out var early)) return new PromptPointResult(early.Status, early.StringResult, Point3d.Origin);
                if (text.Trim().Length == 0 && options.AllowNone) return new PromptPointResult(PromptStatus.None, "", Point3d.Origin);
                if (TryParsePoint(text, out var p)) { RaisePointMonitor(p); return new PromptPointResult(PromptStatus.OK, text, p); }
                HostConsole.WriteLine("Invalid point.");
            }
        }

        public static bool TryParsePoint(string text, out Point3d point)
        {
            point = Point3d.Origin;
            var parts = (text ?? "").Trim().Split(',');
            if (parts.Length < 2 || parts.Length > 3) return false;
            var v = new double[3];
            for (int i = 0; i < parts.Length; i++)
                if (!double.TryParse(parts[i].Trim(), NumberStyles.Float, Inv, out v[i])) return false;
            point = new Point3d(v[0], v[1], v[2]);
            return true;
        }

        public PromptEntityResult GetEntity(string message) => GetEntity(new PromptEntityOptions(message));

        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            while (true)
            {
                if (!Read(options, out var text, out var early)) return new PromptEntityResult(early.Status, early.StringResult, ObjectId.Null);
                if (text.Trim().Length == 0 && options.AllowNone) return new PromptEntityResult(PromptStatus.None, "", ObjectId.Null);
                var parts = text.Trim().Split(new[] { ' ' }, 2, StringSplitOptions.RemoveEmptyEntries);
                var id = parts.Length == 0 ? ObjectId.Null : FindEntity(parts[0]);
                if (id.IsNull) { HostConsole.WriteLine("No entity with handle " + text.Trim() + "."); continue; }
                var picked = Point3d.Origin;
                if (parts.Length > 1 && !TryParsePoint(parts[1], out picked)) { HostConsole.WriteLine("Invalid point."); continue; }
                var t = id.Target.GetType();
                if (options.allowed.Count > 0 && !options.allowed.Any(a => a.exactMatch ? a.type == t : a.type.IsAssignableFrom(t)))
                {
                    HostConsole.WriteLine(options.RejectMessage);
                    continue;
                }
                return RaisePromptForEntityEnding(new PromptEntityResult(PromptStatus.OK, text, id, picked));
            }
        }

        private ObjectId FindEntity(string handle)
        {
            if (!long.TryParse(handle, NumberStyles.HexNumber, Inv, out long h)) return ObjectId.Null;
            return Document.Database.TryGetObjectId(new Handle(h), out var id) && id.Target is Entity ? id : ObjectId.Null;
        }

        // ---- selections ----

        /// <summary>Every entity of the active drawing's current space that passes the filter.</summary>
        public PromptSelectionResult SelectAll() => SelectAll(null);

        public PromptSelectionResult SelectAll(SelectionFilter filter)
        {
            var ids = SpaceEntities().Where(e => filter == null || SelectionFilterMatch.Matches(e, filter.Value)).Select(e => e.ObjectId).ToList();
            return new PromptSelectionResult(ids.Count == 0 ? PromptStatus.Error : PromptStatus.OK, ids.Count == 0 ? null : new SelectionSet(ids));
        }

        public PromptSelectionResult GetSelection() => GetSelection(new PromptSelectionOptions(), null);
        public PromptSelectionResult GetSelection(SelectionFilter filter) => GetSelection(new PromptSelectionOptions(), filter);
        public PromptSelectionResult GetSelection(PromptSelectionOptions options) => GetSelection(options, null);

        /// <summary>Reads handles (several on a line, or ALL) until an empty line; entities the filter rejects are left out.</summary>
        public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            var ids = new List<ObjectId>();
            while (true)
            {
                string text = HostConsole.Prompt(options.MessageForAdding);
                if (IsCancel(text)) return new PromptSelectionResult(PromptStatus.Cancel, null);
                if (text.Trim().Length == 0) break;
                var picked = text.Trim().Equals("ALL", StringComparison.OrdinalIgnoreCase)
                    ? SpaceEntities().Select(e => e.ObjectId)
                    : text.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries).Select(FindEntity).Where(i => !i.IsNull);
                foreach (var id in picked)
                    if ((filter == null || SelectionFilterMatch.Matches((Entity)id.Target, filter.Value)) && (options.AllowDuplicates || !ids.Contains(id)))
                        ids.Add(id);
                if (options.SingleOnly && ids.Count > 0) break;
            }
            return new PromptSelectionResult(ids.Count == 0 ? PromptStatus.Error : PromptStatus.OK, ids.Count == 0 ? null : new SelectionSet(ids));
        }

        private IEnumerable<Entity> SpaceEntities()
        {
            var space = (BlockTableRecord)Document.Database.CurrentSpaceId.Target;
            return space.Owned.OfType<Entity>();
        }
    }
}
