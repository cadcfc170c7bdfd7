// Stand-in host key-in "place shape x,y[,z] x,y[,z] ..." (master units): a closed shape of those vertices (the first
// repeated at the end) in the active model on the active level.
using System.Globalization;
using System.Linq;
using Bentley.GeometryNET;

namespace Bentley.Host.Keyins
{
    internal static class ShapeKeyins
    {
        [HostKeyin("place shape")]
        private static void Shape(string unparsed)
        {
            ModelData model = HostRuntime.ActiveModel;
            if (model == null) { HostRuntime.Print("No design file open"); return; }
            ElementData shape = new ElementData { Type = "Shape", Level = HostRuntime.ActiveLevel };
            foreach (string word in KeyinDispatcher.SplitArguments(unparsed))
            {
                double[] xyz = word.Split(',').Select(w => double.Parse(w, CultureInfo.InvariantCulture)).ToArray();
                shape.Points.Add(new DPoint3d(xyz[0] * model.UorPerMaster, xyz[1] * model.UorPerMaster, (xyz.Length > 2 ? xyz[2] : 0) * model.UorPerMaster));
            }
            shape.Points.Add(shape.Points[0]);
            model.Add(shape);
            HostRuntime.Print("Placed Shape " + shape.Id);
        }
    }
}
