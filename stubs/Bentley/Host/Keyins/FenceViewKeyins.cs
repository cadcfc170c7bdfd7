// Stand-in host key-in "place fence view <n>" (view n, else the selected view), for 194_ORDGeotechnicalTools: the
// active fence becomes a shape over the area the view looks at (see ViewState) in the active model.
using System.Linq;
using Bentley.GeometryNET;

namespace Bentley.Host.Keyins
{
    internal static class FenceViewKeyins
    {
        [HostKeyin("place fence view")]
        private static void FenceView(string unparsed)
        {
            ModelData model = HostRuntime.ActiveModel;
            if (model == null) { HostRuntime.Print("No design file open"); return; }
            int number;
            string word = KeyinDispatcher.SplitArguments(unparsed).FirstOrDefault();
            ViewState view = word != null && int.TryParse(word, out number) && number >= 1 && number <= 8 ? ViewState.Of(model.Design, number) : ViewState.SelectedOf(model.Design);
            double u = model.UorPerMaster, x0 = view.Origin.X * u, y0 = view.Origin.Y * u, x1 = (view.Origin.X + view.Extents.X) * u, y1 = (view.Origin.Y + view.Extents.Y) * u;
            ElementData fence = new ElementData { Type = "Shape", Level = HostRuntime.ActiveLevel };
            fence.Points.AddRange(new[] { new DPoint3d(x0, y0, 0), new DPoint3d(x1, y0, 0), new DPoint3d(x1, y1, 0), new DPoint3d(x0, y1, 0), new DPoint3d(x0, y0, 0) });
            ActiveSettings.Fence = fence;
            HostRuntime.Print("Fence defined by view " + view.Index);
        }
    }
}
