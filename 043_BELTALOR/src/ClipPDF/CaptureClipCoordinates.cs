/*
 * Runs an interactive MicroStation command that places a fixed-size clip rectangle and copies its
 * corners into the main form. Start prompts the user and turns on dynamics. Dynamics then redraws
 * a rectangle anchored at the cursor, and DataPoint writes the corner coordinates and ends the
 * command. Width and height are read again from the form text boxes on every event.
 */
using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation.InteropServices;
using Helpers = BELTALOR.Helpers;
using System.IO;

namespace ClipPDF
{
    public class CaptureClipCoordinates : IPrimitiveCommandEvents
    {
        // class to handle capture of clip values
        private MainForm mfrm;
        string sPath;

        Application oMSApp = Utilities.ComApp;

        public CaptureClipCoordinates(MainForm frm)
        {
            // With a null form the fields stay unset.
            if (frm == null) return;
            mfrm = frm;
            sPath = Path.GetDirectoryName(mfrm.txtDGNFile.Text);

        }

        #region IPrimitiveCommandEvents Members

        public void Cleanup()
        {
        }

        public void DataPoint(ref Point3d Point, View View)
        {
            // The picked point is the lower-left corner. Example: point (1000.5, 2000) with width
            // 400 gives XHigh "1400.5000".
            mfrm.txtXLow.Text = Point.X.ToString("F4");
            mfrm.txtYLow.Text = Point.Y.ToString("F4");
            mfrm.txtXHigh.Text = (Point.X + Helpers.StringHelper.GetValidDouble(mfrm.txtWidth.Text)).ToString("F4");
            mfrm.txtYHigh.Text = (Point.Y + Helpers.StringHelper.GetValidDouble(mfrm.txtHeight.Text)).ToString("F4");

            // Returning to the default command ends this command after a single pick.
            oMSApp.CommandState.StartDefaultCommand();
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            // The fifth point repeats the first to close the shape. Example: cursor (100,200) with
            // width 50 and height 30 gives (100,200),(150,200),(150,230),(100,230),(100,200).
            Point3d[] aPoints = new Point3d[5];
            aPoints[0] = Point;
            aPoints[1] = Point;
            aPoints[1].X = Point.X + Helpers.StringHelper.GetValidDouble(mfrm.txtWidth.Text);
            aPoints[2] = aPoints[1];
            aPoints[2].Y = Point.Y + Helpers.StringHelper.GetValidDouble(mfrm.txtHeight.Text);
            aPoints[3] = aPoints[2];
            aPoints[3].X = aPoints[2].X - Helpers.StringHelper.GetValidDouble(mfrm.txtWidth.Text);
            aPoints[4] = Point;

            ShapeElement oShape = oMSApp.CreateShapeElement1(null, ref aPoints, MsdFillMode.msdFillModeNotFilled);
            oShape.Color = 1;
            oShape.LineWeight = 4;
            // Drawing in the given mode shows the rectangle only temporarily as the cursor moves,
            // without adding an element to the file.
            oShape.Redraw(DrawMode);
        }

        public void Keyin(string Keyin)
        {
        }

        public void Reset()
        {
            oMSApp.CommandState.StartDefaultCommand();
        }

        public void Start()
        {
            oMSApp.ShowCommand("PDF Clip");
            oMSApp.ShowStatus("Select Clip Coords");
            oMSApp.CommandState.StartDynamics();
        }

        #endregion
    }
}
