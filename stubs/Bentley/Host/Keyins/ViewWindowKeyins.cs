// Stand-in host key-ins for the view windows of the active design file: "view on <n>" opens view n, "selview <n>"
// selects it (the view the next fit works on), "fit all" fits the selected view to the active model's elements.
using System.Globalization;
using System.Linq;
using Bentley.GeometryNET;

namespace Bentley.Host.Keyins
{
    internal static class ViewWindowKeyins
    {
        [HostKeyin("view on")]
        private static void On(string unparsed)
        {
            int view;
            if (HostRuntime.ActiveDesign == null || !int.TryParse(unparsed.Trim(), out view) || view < 1 || view > 8) { HostRuntime.Print("view on: view 1-8 expected"); return; }
            ViewState.Of(HostRuntime.ActiveDesign, view).On = true;
            HostRuntime.Print("View " + view + " on");
        }

        [HostKeyin("selview")]
        private static void Select(string unparsed)
        {
            int view;
            if (!int.TryParse(unparsed.Trim(), out view) || view < 1 || view > 8) { HostRuntime.Print("selview: view 1-8 expected"); return; }
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            ViewState.Select(HostRuntime.ActiveDesign, view);
            HostRuntime.Print("View " + view + " selected");
        }

        [HostKeyin("fit all")]
        private static void Fit(string unparsed)
        {
            ModelData model = HostRuntime.ActiveModel;
            if (model == null) { HostRuntime.Print("No design file open"); return; }
            var points = model.Elements.SelectMany(e => e.Points).ToList();
            ViewState view = ViewState.SelectedOf(HostRuntime.ActiveDesign);
            if (points.Count == 0) { HostRuntime.Print("View " + view.Index + " fitted (no elements)"); return; }
            double uor = model.UorPerMaster;
            // This stub fits in plan only: the range leaves out z and the origin's z is 0, whereas
            // MicroStation fits a 3D view to the elements' full range, z included.
            double minX = points.Min(p => p.X) / uor, minY = points.Min(p => p.Y) / uor, maxX = points.Max(p => p.X) / uor, maxY = points.Max(p => p.Y) / uor;
            view.Origin = new DPoint3d(minX, minY, 0);
            view.Extents = new DPoint3d(maxX - minX, maxY - minY, 0);
            HostRuntime.Print(string.Format(CultureInfo.InvariantCulture, "View {0} fitted: {1:0.###},{2:0.###} to {3:0.###},{4:0.###}", view.Index, minX, minY, maxX, maxY));
        }
    }
}
