// Stand-in for a graphic element of a design file in memory: its kind (Line, LineString, Arc, Shape, Text, ...), level,
// points in UORs and any other values of its kind by name (an arc: Radius1, Radius2, Rotation, Start, Sweep in degrees
// and UORs, centre in Points[0]).
using System.Collections.Generic;
using System.Globalization;
using Bentley.GeometryNET;

namespace Bentley.Host
{
    public sealed class ElementData
    {
        public long Id { get; set; }
        public string Type { get; set; }
        public string Level { get; set; } = "Default";
        public List<DPoint3d> Points { get; } = new List<DPoint3d>();
        public Dictionary<string, string> Values { get; } = new Dictionary<string, string>();
        public ModelData Model { get; set; }

        public double Number(string name)
        {
            string text;
            return Values.TryGetValue(name, out text) ? double.Parse(text, CultureInfo.InvariantCulture) : 0;
        }

        public void SetNumber(string name, double value)
        {
            Values[name] = value.ToString("R", CultureInfo.InvariantCulture);
        }
    }
}
