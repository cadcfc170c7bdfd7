// Stand-in host key-ins that place elements in the active model on the active level, coordinates in master units:
// "place line x,y[,z] x,y[,z]", "place linestring p1 p2 p3 ...", "place arc cx,cy[,cz] radius start sweep" (degrees).
using System.Globalization;
using System.Linq;
using Bentley.GeometryNET;

namespace Bentley.Host.Keyins
{
    /// <summary>
    /// In MicroStation these key-ins start interactive placement tools that take their points as
    /// data points; this stub instead reads the points from the key-in text and adds the element at
    /// once, leaving no tool active.
    /// </summary>
    internal static class PlaceKeyins
    {
        [HostKeyin("place line")]
        private static void Line(string unparsed)
        {
            Place("Line", unparsed);
        }

        [HostKeyin("place linestring")]
        private static void LineString(string unparsed)
        {
            Place("LineString", unparsed);
        }

        [HostKeyin("place arc")]
        private static void Arc(string unparsed)
        {
            ModelData model = HostRuntime.ActiveModel;
            if (model == null) { HostRuntime.Print("No design file open"); return; }
            var words = KeyinDispatcher.SplitArguments(unparsed);
            ElementData arc = new ElementData { Type = "Arc", Level = HostRuntime.ActiveLevel };
            arc.Points.Add(Point(words[0], model.UorPerMaster));
            double radius = Number(words[1]) * model.UorPerMaster;
            arc.SetNumber("Radius1", radius);
            arc.SetNumber("Radius2", radius);
            arc.SetNumber("Rotation", 0);
            arc.SetNumber("Start", Number(words[2]));
            arc.SetNumber("Sweep", Number(words[3]));
            model.Add(arc);
            HostRuntime.Print("Placed Arc " + arc.Id);
        }

        private static void Place(string type, string unparsed)
        {
            ModelData model = HostRuntime.ActiveModel;
            if (model == null) { HostRuntime.Print("No design file open"); return; }
            ElementData element = new ElementData { Type = type, Level = HostRuntime.ActiveLevel };
            element.Points.AddRange(KeyinDispatcher.SplitArguments(unparsed).Select(w => Point(w, model.UorPerMaster)));
            model.Add(element);
            HostRuntime.Print("Placed " + type + " " + element.Id);
        }

        private static DPoint3d Point(string text, double uorPerMaster)
        {
            double[] xyz = text.Split(',').Select(Number).ToArray();
            return new DPoint3d(xyz[0] * uorPerMaster, xyz[1] * uorPerMaster, (xyz.Length > 2 ? xyz[2] : 0) * uorPerMaster);
        }

        private static double Number(string text)
        {
            return double.Parse(text, CultureInfo.InvariantCulture);
        }
    }
}
