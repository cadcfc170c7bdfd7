/*
 * Registers two AutoCAD commands that each open a modeless Windows Forms dialog. GeoTechTools
 * opens its form only when a coordinate system is reported, and otherwise shows an error box.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using System.Windows.Forms;

[assembly: CommandClass(typeof(FenvaVia.C3DGeoTechTools))]
[assembly: CommandClass(typeof(FenvaVia.C3DGeoTechToolsLable))]

namespace FenvaVia
{
    public class C3DGeoTechTools
    {
        [CommandMethod("GeoTechTools")]
        public void LaunchGeoTechTools()
        {
            string ucs = GeoTechTools.GetCoordinateSystem();

            // An empty string from GetCoordinateSystem is treated as "no coordinate system set".
            if(ucs != "")
            {
                var gttForm = new GeoTechToolsForm();
                // Modeless, so the drawing stays usable while the form is open.
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog((Form)gttForm);
            }
            else
            {
                MessageBox.Show("Please set the coordinate system", "Coordinate System Not Set",MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }

    public class C3DGeoTechToolsLable
    {
        [CommandMethod("GeoTechToolsLabeler")]
        public void LaunchGeoTechToolsLabel()
        {
            var lblForm = new LabelingForm();
            // Opens with no coordinate-system check.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog((Form)lblForm);
        }
    }
}
