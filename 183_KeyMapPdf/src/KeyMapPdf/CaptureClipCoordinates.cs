/*
 * Interactive MicroStation primitive command that lets the user place a clip square over the PDF
 * raster shown in MainForm. Start turns on dynamics; on each cursor move Dynamics repositions the
 * square, resizes it only when the form's scale percentage has changed, keeps it inside the raster
 * and redraws it as transient graphics. A data point that passes validation moves the form to its
 * next stage, while Reset ends the command and clears the square.
 */
using System;
using System.IO;
using Bentley.Interop.MicroStationDGN;

namespace KeyMapPdf
{
    public class CaptureClipCoordinates : IPrimitiveCommandEvents
    {
        MainForm mfrm;
        private Application oMSApp = Bentley.MicroStation.InteropServices.Utilities.ComApp;
        String sPath;
        /// <summary>
        /// Starts at 0.0, so the first Dynamics call sizes the square unless the percentage is
        /// itself 0.
        /// </summary>
        Double lastPercentage = 0.0;

        public CaptureClipCoordinates(MainForm frm)
        {
            if (frm == null)
            {
                return;
            }
            mfrm = frm;
            sPath = Path.GetDirectoryName(mfrm.txtDGNFile.Text);
        }

        public void Cleanup()
        {
            
        }

        public void DataPoint(ref Point3d Point, View View)
        {
            // If PdfValidate fails the point is ignored and dynamics keep running, so the user can
            // click again.
            if (!mfrm.PdfValidate()) return;
            mfrm.stageToggler.SetStage(4);
            mfrm.DesignBtnToClearBtn();
            oMSApp.CommandState.StartDefaultCommand();
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            // Point = upper left corner of clip

            //  Update new values to clip
            mfrm.clipSquare.SetPoint(Point);            // point(upper left)
            // The square is resized only when the percentage changes, while its point is set and
            // clamped on every move.
            if(lastPercentage != mfrm.GetScalePercentage())
            {
                lastPercentage = mfrm.GetScalePercentage();
                mfrm.clipSquare.SetSize(mfrm.pdfRaster, lastPercentage);  // resize
            }
            mfrm.clipSquare.FitInsidePdf(mfrm.pdfRaster);

            // Delete transient
            mfrm.clipSquare.ResetTransient();
            mfrm.clipSquare.CreateTransientSquare(oMSApp);
            
            // Redraw screen
            oMSApp.RedrawAllViews(MsdDrawingMode.msdDrawingModeNormal);
        }

        public void Keyin(string Keyin)
        {
        }

        public void Reset()
        {
            oMSApp.CommandState.StartDefaultCommand();
            mfrm.clipSquare.ResetTransient();
        }

        public void Start()
        {
            oMSApp.ShowCommand("PDF Clip");
            oMSApp.ShowStatus("Select Clip Coords");
            oMSApp.CommandState.StartDynamics();
        }
    }
}
