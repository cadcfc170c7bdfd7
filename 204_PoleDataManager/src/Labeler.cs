using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;
using C3DLightPoleData;

namespace PoleDataManager
{
    /// <summary>
    /// Labels the poles and load centers of the grids in the active model: a text of the pole or load center number at
    /// each one's location (master units).
    /// </summary>
    internal static class Labeler
    {
        internal static void LabelLightPoles(List<LightPoleDataObject> poles)
        {
            if (poles == null) return;
            foreach (LightPoleDataObject pole in poles)
                Label(pole.poleNumber, pole.easting, pole.northing);
        }

        internal static void LabelLoadCenters(List<LoadCenterDataObject> loadCenters)
        {
            if (loadCenters == null) return;
            foreach (LoadCenterDataObject loadCenter in loadCenters)
                Label(loadCenter.loadCenterNumber, loadCenter.easting, loadCenter.northing);
        }

        private static void Label(string text, double easting, double northing)
        {
            if (string.IsNullOrEmpty(text)) return;
            Application app = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;
            Point3d origin = new Point3d { X = easting, Y = northing };
            Matrix3d rotation = app.Matrix3dIdentity();
            TextElement label = app.CreateTextElement1(null, text, ref origin, ref rotation);
            app.ActiveModelReference.AddElement(label);
        }
    }
}
