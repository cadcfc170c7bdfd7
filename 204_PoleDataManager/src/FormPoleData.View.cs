using Bentley.Interop.MicroStationDGN;

namespace PoleDataManager
{
    public partial class FormPoleData
    {
        /// <summary>Shows the element's range in view 1.</summary>
        private void ZoomExtents(Element element)
        {
            Range3d range = element.Range;
            View view = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.Views[1];
            view.Origin = range.Low;
            view.Extents = new Point3d { X = range.High.X - range.Low.X, Y = range.High.Y - range.Low.Y, Z = range.High.Z - range.Low.Z };
            view.Redraw();
        }
    }
}
