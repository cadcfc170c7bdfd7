// Stand-in host key-ins that place text in the active model on the active level, coordinates in master units:
// "place text x,y[,z] "text"" (a text element) and "place textnode x,y[,z] "line 1" "line 2" ..." (a text node,
// its lines kept in order).
using System.Globalization;
using System.Linq;
using Bentley.GeometryNET;

namespace Bentley.Host.Keyins
{
    internal static class TextKeyins
    {
        [HostKeyin("place text")]
        private static void Text(string unparsed)
        {
            Place("Text", unparsed);
        }

        [HostKeyin("place textnode")]
        private static void TextNode(string unparsed)
        {
            Place("TextNode", unparsed);
        }

        private static void Place(string type, string unparsed)
        {
            ModelData model = HostRuntime.ActiveModel;
            if (model == null) { HostRuntime.Print("No design file open"); return; }
            var words = KeyinDispatcher.SplitArguments(unparsed);
            double[] xyz = words[0].Split(',').Select(w => double.Parse(w, CultureInfo.InvariantCulture)).ToArray();
            ElementData element = new ElementData { Type = type, Level = HostRuntime.ActiveLevel };
            element.Points.Add(new DPoint3d(xyz[0] * model.UorPerMaster, xyz[1] * model.UorPerMaster, (xyz.Length > 2 ? xyz[2] : 0) * model.UorPerMaster));
            element.Values[TextData.Key] = TextData.Join(words.Skip(1));
            model.Add(element);
            HostRuntime.Print("Placed " + type + " " + element.Id);
        }
    }
}
