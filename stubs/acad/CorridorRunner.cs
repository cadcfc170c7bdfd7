// Part of the Autodesk host stand-in's program (acad.exe): the corridor engine's part in running corridor
// subassemblies (classes a plug-in loaded with NETLOAD derives from its subassembly template).
//   ALIGNMENT name x1,y1 x2,y2 [starting station] [cross slopes]   a straight alignment (see Alignment.cs)
//   SURFACE name elevation [grade x] [grade y]                     a plane surface (see Surface.cs)
//   SUBASSEMBLY Namespace.Class, then one setting a line up to END:
//     mode layout|corridor|calculation   (corridor processes the baseline at each station; layout is the default)
//     alignment NAME                     the baseline
//     station S  |  stations FROM TO STEP   the stations of the region
//     offset O / elevation E             where the subassembly's origin lies (corridor mode)
//     fixed O E                          the assembly sits at a fixed offset and elevation from an offset alignment
//     param NAME VALUE                   an input parameter (the type of the parameter the class declared)
//     offsettarget LOGICALNAME NAME      alignment NAME, else the line on layer NAME
//     elevationtarget LOGICALNAME NAME   the 3D line on layer NAME
//     surface LOGICALNAME NAME           surface NAME
//     point NAME STATION OFFSET ELEVATION   a marked point
//     corridor NAME                      the corridor's name
//     assembly NAME                      the assembly the subassembly belongs to (made in the drawing if none has the name)
// The class is created by name and its steps are called as the host calls them (GetLogicalNames,
// GetInputParameters, GetOutputParameters, then Draw at each station, with a transaction open); the points,
// links, shapes, output parameters and recorded errors of each station are printed.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Runtime;
using AutodeskHost;

namespace Acad
{
    public static class CorridorRunner
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        /// <summary>The state of the last SUBASSEMBLY run.</summary>
        public static CorridorState LastState { get; private set; }

        private static double Num(string s) => double.Parse(s, NumberStyles.Float, Inv);
        private static string F(double d) => d.ToString("0.####", Inv);

        private static Point2d Pt(string s)
        {
            var a = s.Split(',');
            return new Point2d(Num(a[0]), Num(a[1]));
        }

        private static void Append(Document doc, Autodesk.AutoCAD.DatabaseServices.Entity e)
        {
            using (var tr = doc.Database.TransactionManager.StartTransaction())
            {
                var space = (BlockTableRecord)tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite);
                space.AppendEntity(e);
                tr.AddNewlyCreatedDBObject(e, true);
                tr.Commit();
            }
        }

        public static void Alignment(Document doc)
        {
            string name = HostConsole.Prompt("Alignment name: ");
            var start = Pt(HostConsole.Prompt("Start point: "));
            var end = Pt(HostConsole.Prompt("End point: "));
            // A Civil 3D alignment can be made of lines, curves and spirals; this one is only the
            // straight run from the start point to the end point.
            var a = new Autodesk.Civil.DatabaseServices.Alignment { Name = name, StartPoint = start, EndPoint = end };
            if (HostConsole.HasPending) a.StartingStation = Num(HostConsole.Prompt("Starting station: "));
            if (HostConsole.HasPending) a.CrossSlopes = HostConsole.Prompt("Superelevation: ");
            Append(doc, a);
            HostConsole.WriteLine("Alignment " + name + " " + a.Handle);
        }

        public static void Surface(Document doc)
        {
            string name = HostConsole.Prompt("Surface name: ");
            // Civil 3D surfaces are built from points, breaklines and the like; this one is the
            // plane surface given by an elevation and the optional grades.
            var s = new Autodesk.Civil.DatabaseServices.Surface { Name = name, Elevation = Num(HostConsole.Prompt("Elevation: ")) };
            if (HostConsole.HasPending) s.GradeX = Num(HostConsole.Prompt("Grade X: "));
            if (HostConsole.HasPending) s.GradeY = Num(HostConsole.Prompt("Grade Y: "));
            Append(doc, s);
            HostConsole.WriteLine("Surface " + name + " " + s.Handle);
        }

        private static ObjectId AssemblyId(Document doc, string name)
        {
            foreach (var e in ModelSpace(doc.Database))
                if (e is Assembly a && string.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase)) return e.ObjectId;
            var made = new Assembly { Name = name };
            Append(doc, made);
            return made.ObjectId;
        }

        private static IEnumerable<Autodesk.AutoCAD.DatabaseServices.Entity> ModelSpace(Database db)
        {
            var ms = (BlockTableRecord)SymbolUtilityServices.GetBlockModelSpaceId(db).GetObject(OpenMode.ForRead);
            foreach (ObjectId id in ms) yield return (Autodesk.AutoCAD.DatabaseServices.Entity)id.GetObject(OpenMode.ForRead);
        }

        private static ObjectId Find(Database db, string name, Func<Autodesk.AutoCAD.DatabaseServices.Entity, bool> byLayer, bool alignments, bool surfaces)
        {
            foreach (var e in ModelSpace(db))
            {
                if (alignments && e is Autodesk.Civil.DatabaseServices.Alignment a && string.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase)) return e.ObjectId;
                if (surfaces && e is Autodesk.Civil.DatabaseServices.Surface s && string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase)) return e.ObjectId;
            }
            if (byLayer != null)
                foreach (var e in ModelSpace(db))
                    if (byLayer(e) && string.Equals(e.Layer, name, StringComparison.OrdinalIgnoreCase)) return e.ObjectId;
            throw new ArgumentException("Nothing named " + name + " in the drawing.");
        }

        private static Type FindClass(string name)
        {
            foreach (var asm in AppDomain.CurrentDomain.GetAssemblies())
            {
                var t = PluginLoader.Types(asm).FirstOrDefault(x => string.Equals(x.FullName, name, StringComparison.OrdinalIgnoreCase));
                if (t != null) return t;
            }
            throw new ArgumentException("No subassembly class " + name + " is loaded.");
        }

        private static void Step(object sa, string name) => sa.GetType().GetMethod(name, Type.EmptyTypes).Invoke(sa, null);

        public static void Run(Document doc)
        {
            string className = HostConsole.Prompt("Subassembly class: ");
            var type = FindClass(className);
            var state = new CorridorState { CurrentSubassemblyName = type.Name };
            LastState = state;
            var db = doc.Database;
            var settings = new List<string[]>();
            for (string line; (line = HostConsole.ReadLine()) != null;)
            {
                line = line.Trim();
                if (line.Equals("END", StringComparison.OrdinalIgnoreCase)) break;
                if (line.Length > 0) settings.Add(line.Split(new[] { ' ' }, 2 + (line.StartsWith("param ", StringComparison.OrdinalIgnoreCase) ? 1 : 3), StringSplitOptions.RemoveEmptyEntries));
            }

            var mode = CorridorMode.Layout;
            var stations = new List<double>();
            var sa = Activator.CreateInstance(type);
            CorridorHost.Current = state;
            try
            {
                state.Mode = CorridorMode.LogicalNamesAndParameters;
                Step(sa, "GetLogicalNames");
                Step(sa, "GetInputParameters");
                Step(sa, "GetOutputParameters");

                foreach (var s in settings)
                {
                    switch (s[0].ToLowerInvariant())
                    {
                        case "mode":
                            mode = s[1].Equals("corridor", StringComparison.OrdinalIgnoreCase) ? CorridorMode.ProcessingBaseline
                                : s[1].Equals("calculation", StringComparison.OrdinalIgnoreCase) ? CorridorMode.Calculation : CorridorMode.Layout;
                            break;
                        case "alignment":
                            state.CurrentAlignmentId = state.CurrentBaselineId = Find(db, s[1], null, true, false);
                            break;
                        case "station": stations.Add(Num(s[1])); break;
                        case "stations":
                            for (double st = Num(s[1]); st <= Num(s[2]) + 1e-9; st += Num(s[3])) stations.Add(st);
                            break;
                        case "offset": state.CurrentOffset = Num(s[1]); break;
                        case "elevation": state.CurrentElevation = Num(s[1]); break;
                        case "fixed":
                            state.CurrentAlignmentIsOffsetAlignment = state.CurrentAssemblyOffsetIsFixed = true;
                            state.CurrentAssemblyFixedOffset = Num(s[1]);
                            state.CurrentAssemblyFixedElevation = Num(s[2]);
                            break;
                        case "param": SetParam(state, s[1], s.Length > 2 ? s[2] : ""); break;
                        case "offsettarget":
                            // Civil 3D takes targets from several kinds of drawing objects
                            // (alignments, polylines, feature lines and others); here an offset
                            // target is a named alignment or a Line found by its layer, and an
                            // elevation target below is only such a Line.
                            state.ParamsOffsetTarget.Add(s[1], new WidthOffsetTarget(Find(db, s[2], e => e is Line, true, false)));
                            break;
                        case "elevationtarget":
                            state.ParamsElevationTarget.Add(s[1], new SlopeElevationTarget(Find(db, s[2], e => e is Line, false, false)));
                            break;
                        case "surface": state.ParamsSurface.Add(s[1], Find(db, s[2], null, false, true)); break;
                        case "corridor": state.CurrentCorridorName = s[1]; break;
                        case "assembly": state.CurrentAssemblyId = AssemblyId(doc, s[1]); break;
                        case "point":
                            state.ParamsPoint.Add(s[1].ToUpperInvariant(), Num(s[2]), Num(s[3]), Num(s[4]));
                            break;
                        default: throw new ArgumentException("Unknown subassembly setting: " + s[0]);
                    }
                }
                if (stations.Count == 0) stations.Add(0.0);
                state.Mode = mode;
                state.CurrentRegionStartStation = stations.Min();
                state.CurrentRegionEndStation = stations.Max();

                int printedErrors = 0;
                PrintErrors(state, ref printedErrors);
                foreach (double station in stations)
                {
                    state.CurrentStation = station;
                    state.ClearGeometry();
                    using (var tr = db.TransactionManager.StartTransaction())
                    {
                        Step(sa, "Draw");
                        tr.Commit();
                    }
                    HostConsole.WriteLine("Station " + F(station));
                    Print(state);
                    PrintErrors(state, ref printedErrors);
                }
            }
            finally { CorridorHost.Current = null; }
        }

        private static void SetParam(CorridorState state, string name, string value)
        {
            if (state.ParamsLong.Contains(name)) state.ParamsLong.Item(name).Value = int.Parse(value, Inv);
            else if (state.ParamsDouble.Contains(name)) state.ParamsDouble.Item(name).Value = Num(value);
            else if (state.ParamsString.Contains(name)) state.ParamsString.Item(name).Value = value;
            else if (int.TryParse(value, NumberStyles.Integer, Inv, out int i)) state.ParamsLong.Add(name, i);
            else if (double.TryParse(value, NumberStyles.Float, Inv, out double d)) state.ParamsDouble.Add(name, d);
            else state.ParamsString.Add(name, value);
        }

        private static void Print(CorridorState state)
        {
            foreach (var p in state.Points)
                HostConsole.WriteLine(("Point " + p.Index + " " + F(p.Offset) + " " + F(p.Elevation) + " " + p.Codes).TrimEnd());
            foreach (var l in state.Links)
                HostConsole.WriteLine(("Link " + l.Index + " " + string.Join(",", l.Points.Select(p => p.Index)) + " " + l.Codes).TrimEnd());
            foreach (var s in state.Shapes)
                HostConsole.WriteLine(("Shape " + s.Index + " " + string.Join(",", s.Links.Select(l => l.Index)) + " " + s.Codes).TrimEnd());
            var outputs = state.ParamsLong.Cast<IParam>().Concat(state.ParamsDouble).Concat(state.ParamsString)
                .Where(p => p.Access == ParamAccessType.Output || p.Access == ParamAccessType.InOut);
            foreach (var p in outputs)
                HostConsole.WriteLine("Output " + p.Key + " = " + (p.ValueObject is double d ? F(d) : Convert.ToString(p.ValueObject, Inv)));
        }

        private static void PrintErrors(CorridorState state, ref int printed)
        {
            for (; printed < state.Errors.Count; printed++)
            {
                var e = state.Errors[printed];
                HostConsole.WriteLine(e.Level + " " + (Enum.IsDefined(typeof(CorridorError), e.Error) ? e.Error.ToString() : ((int)e.Error).ToString(Inv))
                                      + (": " + e.Message.Trim()).TrimEnd() + (e.Source.Length > 0 ? " (" + e.Source + ")" : ""));
            }
        }
    }
}
