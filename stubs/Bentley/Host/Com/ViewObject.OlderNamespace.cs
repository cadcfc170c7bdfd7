// Stand-in for the host's COM view under the interop's older namespace (MicroStationDGN.View): Fit, the view's area
// made the range of the active model's elements.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class ViewObject
    {
        public void Fit(bool IncludeReferences = false)
        {
            ModelData model = HostRuntime.ActiveModel;
            if (model == null || model.Elements.Count == 0)
                return;
            Range3d all = ((ElementObject)ElementObject.From(model.Elements[0])).Range;
            foreach (ElementData element in model.Elements)
            {
                Range3d r = ((ElementObject)ElementObject.From(element)).Range;
                all.Low = new Point3d { X = System.Math.Min(all.Low.X, r.Low.X), Y = System.Math.Min(all.Low.Y, r.Low.Y) };
                all.High = new Point3d { X = System.Math.Max(all.High.X, r.High.X), Y = System.Math.Max(all.High.Y, r.High.Y) };
            }
            Origin = all.Low;
            Extents = new Point3d { X = all.High.X - all.Low.X, Y = all.High.Y - all.Low.Y };
        }
    }
}
