/*
 * Runs an interactive MicroStation tool that places drainage outfall cells where the user
 * left-clicks, with a shared modeless form holding the outfall details and the chosen alignment.
 * The constructor opens the static form once; each data button places a cell through the COM API,
 * and a right click or closing the form exits the tool and clears the form reference. Placement
 * finds or copies an item type library, scales the cell from the model's DesignScale, puts it on a
 * named level, marks it as annotation and attaches the item type. Helper methods turn a point into
 * a station and offset on a named alignment, or into latitude and longitude.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using PELTELIN.CADD.Bentley.Connect;

namespace BrareLor
{
    partial class PlaceDrainageOutfall : DgnElementSetTool
    {
        /// <summary>
        /// Shared by every tool instance: the constructor creates it only when null and ExitTool
        /// resets it, so a restarted tool reuses the open form instead of opening a second one.
        /// </summary>
        static BrareLorForm m_formMain = null;

        #region Constructors

        /// <summary>
        /// Private, so instances come from InstallNewInstance, which also installs the tool.
        /// </summary>
        private PlaceDrainageOutfall()
        {
            if (m_formMain == null)
            {
                m_formMain = new BrareLorForm();
                m_formMain.TopMost = true;

                // subscribe to the form close event
                m_formMain.FormClosed += M_formMain_FormClosed;

                // Show is modeless, so MicroStation keeps passing button events to the tool while
                // the form stays open.
                m_formMain.Show();
            }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Handles the FormClosed event of the m_formMain control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="FormClosedEventArgs"/> instance containing the event data.</param>
        private void M_formMain_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
        {
            // A user closing the form ends the tool the same way a right click does.
            ExitTool();
        }

        #endregion

        #region Overridden Methods

        protected override void OnRestartTool()
        {
            // The new instance finds m_formMain already set, so no extra form opens on restart.
            InstallNewInstance();
        }

        public static void InstallNewInstance()
        {
            PlaceDrainageOutfall tool = new PlaceDrainageOutfall();
            tool.InstallTool();

            MessageCenter.Instance.ShowMessage(MessageType.Info, "Place Drainage Outfall", "Left click to place a drainage outfall cell. Right click to complete.", MessageAlert.None);
        }

        protected override void OnPostInstall()
        {
            NotificationManager.OutputPrompt("Left click to place a drainage outfall cell. Right click to complete.");
        }

        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            // Each left click places one cell at once; the tool stays active for further clicks.
            PlaceDrainageCell(ev.Point);
            return false;
        }

        private static DrainageOutfallObject CreateDrainagePoint(DPoint3d point)
        {
            DrainageOutfallObject drainagePoint = new DrainageOutfallObject();

            // X, Y and Z are divided by UorPerMaster. With 1000 UORs per
            // master unit, X = 250000 becomes 250.
            drainagePoint.Point = AdjustPointWithUOM(point);
            // Find searches nested containers too, and indexing [0] needs each named control to
            // exist on the form.
            drainagePoint.OutfallInfo = ((TextBox)m_formMain.Controls.Find("textBoxOutfallInfo", true)[0]).Text;
            drainagePoint.Description = ((TextBox)m_formMain.Controls.Find("textBoxDescription", true)[0]).Text;
            drainagePoint.DrainageArea = ((TextBox)m_formMain.Controls.Find("textBoxDrainageArea", true)[0]).Text;
            drainagePoint.ReceivingWater = ((TextBox)m_formMain.Controls.Find("textBoxReceivingWater", true)[0]).Text;

            // get Alignment info
            drainagePoint.AssociatedAlignment = ((ComboBox)m_formMain.Controls.Find("comboBoxAlignment", true)[0]).SelectedItem.ToString();
            // The point is already divided by UorPerMaster, so the alignment projection gets those
            // scaled coordinates.
            GetStationOffsetValue(drainagePoint.AssociatedAlignment, drainagePoint.Point, out var station, out var offset);
            drainagePoint.Station = station;
            drainagePoint.Offset = offset;
            return drainagePoint;
        }

        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            ExitTool();
            return true;
        }

        protected override void ExitTool()
        {

            if (m_formMain != null)
            {
                if ((from f in System.Windows.Forms.Application.OpenForms.OfType<BrareLorForm>()
                     select f).Any())
                { 
                    // The window is closed only if a BrareLorForm is still open.
                    m_formMain.Close();
                }
                // Cleared even when no BrareLorForm was open, so the next constructor opens a
                // fresh form.
                m_formMain = null;
            }
            base.ExitTool();
        }

        public override StatusInt OnElementModify(Element element)
        {
            // No selected element is modified; cells are created in PlaceDrainageCell.
            return StatusInt.Error;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Returns a new point and leaves the input unchanged.
        /// </summary>
        private static DPoint3d AdjustPointWithUOM(DPoint3d point)
        {
            DPoint3d adjustedPt = new DPoint3d();
            double uom = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            adjustedPt.X = point.X / uom;
            adjustedPt.Y = point.Y / uom;
            adjustedPt.Z = point.Z / uom;
            return adjustedPt;
        }

        private static void PlaceDrainageCell(DPoint3d point)
        {
            // Supplies the library, item type, cell and level names used below.
            DrainagePointApplicationData appData = new DrainagePointApplicationData();
            Bentley.Interop.MicroStationDGN.Application app = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;
            try
            {
                // Comes from the active file, or is copied into it from an open DGN library.
                var itemTypeLibrary = GetItemTypeLibrary(appData.ItemTypeLibrary);
                var itemType = itemTypeLibrary.GetItemTypeByName(appData.ItemType);
                if (itemTypeLibrary != null)
                {
                    // Used when the model has no DesignScale property; otherwise that value
                    // replaces it, so a DesignScale of 50 gives a scale of (50, 50, 50).
                    double cellScale = 240;
                    Bentley.Interop.MicroStationDGN.PropertyHandler propertyHandler = Utilities.ComApp.CreatePropertyHandler(Utilities.ComApp.ActiveModelReference);
                    if (propertyHandler != null && propertyHandler.SelectByAccessString("DesignScale"))
                        cellScale = (double)propertyHandler.GetValue();

                    // The cell library is attached before CreateCellElement2 so the cell named by
                    // appData can be found.
                    app.AttachCellLibrary(appData.CellLibrary, Bentley.Interop.MicroStationDGN.MsdConversionMode.Never);
                    double uom = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
                    // Same UorPerMaster division as AdjustPointWithUOM, built as a COM Point3d.
                    Bentley.Interop.MicroStationDGN.Point3d origin = new Bentley.Interop.MicroStationDGN.Point3d() { X = point.X / uom, Y = point.Y / uom, Z = point.Z / uom };
                    Bentley.Interop.MicroStationDGN.Point3d scale = new Bentley.Interop.MicroStationDGN.Point3d() { X = cellScale, Y = cellScale, Z = cellScale };

                    Bentley.Interop.MicroStationDGN.CellElement cellElement = app.CreateCellElement2(appData.CellName, ref origin, ref scale, true, app.Matrix3dIdentity());
                    // The level is looked up by name in the active design file.
                    Bentley.Interop.MicroStationDGN.Level cellLevel = app.ActiveDesignFile.Levels.Find(appData.CellLevel, null);
                    cellElement.Level = cellLevel;
                    // The element is added first, so Rewrite after setting IsAnnotation updates
                    // the stored element.
                    app.ActiveModelReference.AddElement(cellElement);
                    var annotationPropertyHandler = Utilities.ComApp.CreatePropertyHandler(cellElement);
                    // The annotation flag is set only when the cell exposes that property.
                    if (annotationPropertyHandler != null && annotationPropertyHandler.SelectByAccessString("IsAnnotation"))
                    {
                        object value = true;
                        annotationPropertyHandler.SetValue(ref value);
                        cellElement.Rewrite();
                    }

                    AppendDrainageOutfallItemtype(itemType, cellElement, appData);
                }
            }
            catch (Exception ex)
            {
                // Errors are shown to the user and not rethrown, so the tool stays installed for
                // the next click.
                System.Windows.Forms.MessageBox.Show("Error occured placing drainage outfall cell: \n\n" + ex.Message, "Error Placing Outfall Cell", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

            }
        }

        private static (double latitude, double longitude, Bentley.Interop.MicroStationDGN.GeographicCoordinateSystem gcs) ConvertPointToLatLong(Bentley.Interop.MicroStationDGN.CellElement cellElement)
        {
            // Both stay 0.0 when the model has no GCS or it has no name.
            double latitude = 0.0;
            double longitude = 0.0;

            var gcs = Utilities.ComApp.ActiveModelReference.GetGCS(true);
            if (gcs != null && !String.IsNullOrEmpty(gcs.Name))
            {
                // The cell origin is passed straight to the GCS conversion.
                Bentley.Interop.MicroStationDGN.GeoPoint3D geoPoint = gcs.LatLongFromMasterUnits(cellElement.Origin);
                latitude = geoPoint.Latitude;
                longitude = geoPoint.Longitude;
            }

            return (latitude, longitude, gcs);
        }

        private static void GetStationOffsetValue(string alignmentName, DPoint3d point, out string station, out string offset)
        {
            Alignment selectedAlignment = null;
            // Names match without regard to case; the first match wins.
            foreach (var align in Alignments.GetAlignments())
            {
                if (align.Name.ToLower() == alignmentName.ToLower())
                {
                    selectedAlignment = align;
                    break;
                }
            }

            if (selectedAlignment != null)
            {
                var linearPt = selectedAlignment.LinearGeometry.ProjectPointOnPerpendicular(point);

                double offsetVal;
                // A nonzero OffsetOnExtension is used in preference to Offset.
                if (linearPt.OffsetOnExtension != 0)
                {
                    offsetVal = linearPt.OffsetOnExtension * 3.280839895;
                }
                else
                {
                    offsetVal = linearPt.Offset * 3.280839895;
                }

                // The station comes from the distance along plus any distance on the extension.
                station = GeometryHelper.GetStationFromDistanceAlong(selectedAlignment, linearPt.DistanceAlong + linearPt.DistanceOnExtension);
                
                // Negative means left: offsetVal -6.5617 gives "6.56 LT", 3.2808 gives "3.28 RT",
                // and zero gives "0 RT".
                if (offsetVal < 0) 
                {
                    offset = Math.Round(offsetVal * -1.0, 2, MidpointRounding.AwayFromZero).ToString() + " LT";
                }
                else
                {
                    offset = Math.Round(offsetVal, 2, MidpointRounding.AwayFromZero).ToString() + " RT";
                }
            }
            else
            {
                // Placeholder values when no alignment name matches.
                station = "00+00.00";
                offset = "00";
            }
        }

        private static ItemTypeLibrary GetItemTypeLibrary(string libraryName)
        {
            DgnFile dgnFile = Session.Instance.GetActiveDgnFile();
            // The active file is checked first, so a library copied in earlier is found here next
            // time.
            ItemTypeLibrary library = ItemTypeLibrary.FindByName(libraryName, dgnFile);
            if (library != null)
            {
                return library;
            }
            foreach (DgnFile openFile in new DgnLibIterator(Bentley.MstnPlatformNET.DgnLibSelector.Open))
            {
                library = ItemTypeLibrary.FindByName(libraryName, openFile);
                if (library != null)
                {
                    // The copy is written into the active file, so later lookups stop at the first
                    // check.
                    ItemTypeLibrary clone = library.CloneForFile(dgnFile);
                    clone.Write();
                    return clone;
                }
            }

            // PlaceDrainageCell gets null when no file holds the library.
            return null;
        }

        #endregion
    }
}
