// Stand-in for the host's cells: a cell is a model of the attached cell library; a placed cell is an element of type
// "Cell" holding the cell's name, scale, angle and its range (xmin,ymin,xmax,ymax in UORs, from the cell model's
// element points scaled about the origin), its one point the origin.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using Bentley.GeometryNET;

namespace Bentley.Host
{
    public static class Cells
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        /// <summary>The cell's model in the attached library, or null (with a message) when there is none.</summary>
        public static ModelData Find(string name)
        {
            if (string.IsNullOrEmpty(ActiveSettings.CellLibrary) || !File.Exists(ActiveSettings.CellLibrary))
            {
                HostRuntime.Print("No cell library attached");
                return null;
            }
            ModelData cell = DesignFileFormat.Load(ActiveSettings.CellLibrary).FindModel(name);
            if (cell == null)
                HostRuntime.Print("Cell " + name + " not found in " + ActiveSettings.CellLibrary);
            return cell;
        }

        /// <summary>A cell element (not yet in a model) for the library cell at origin (UORs).</summary>
        public static ElementData Create(ModelData cell, DPoint3d origin, double scale, double angleDegrees)
        {
            ElementData element = new ElementData { Type = "Cell", Level = HostRuntime.ActiveLevel };
            element.Points.Add(origin);
            element.Values["name"] = cell.Name;
            element.SetNumber("scale", scale);
            element.SetNumber("angle", angleDegrees);
            SetRange(element, cell, origin, scale);
            return element;
        }

        /// <summary>Makes the cell element the given library cell, keeping its origin, scale and angle.</summary>
        public static void Replace(ElementData element, ModelData cell)
        {
            element.Values["name"] = cell.Name;
            SetRange(element, cell, element.Points[0], element.Number("scale"));
        }

        private static void SetRange(ElementData element, ModelData cell, DPoint3d origin, double scale)
        {
            DPoint3d[] points = cell.Elements.SelectMany(e => e.Points).ToArray();
            if (points.Length == 0)
                points = new[] { new DPoint3d(0, 0, 0) };
            element.Values["range"] = string.Join(",", new[]
            {
                origin.X + scale * points.Min(p => p.X), origin.Y + scale * points.Min(p => p.Y),
                origin.X + scale * points.Max(p => p.X), origin.Y + scale * points.Max(p => p.Y),
            }.Select(v => v.ToString("R", Inv)));
        }

        /// <summary>The plan distance from a point to a placed cell's range (0 inside it).</summary>
        public static double Distance(ElementData element, DPoint3d p)
        {
            string range;
            if (!element.Values.TryGetValue("range", out range))
                return double.MaxValue;
            double[] r = range.Split(',').Select(v => double.Parse(v, Inv)).ToArray();
            double dx = Math.Max(0, Math.Max(r[0] - p.X, p.X - r[2]));
            double dy = Math.Max(0, Math.Max(r[1] - p.Y, p.Y - r[3]));
            return Math.Sqrt(dx * dx + dy * dy);
        }
    }
}
