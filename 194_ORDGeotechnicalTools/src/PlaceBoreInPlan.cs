/*
 * Places borehole records onto the active 2D plan model as cells with ID labels. PlaceBoreholes
 * checks the model's coordinate system and dimension, then opens the form after filling its
 * surface combo box. DrawBoreholes takes the settings gathered there and finds each borehole's
 * plan position from lat/long, northing/easting or station/offset along a named alignment. It can
 * drape the elevation onto a terrain, then calls PlaceCell and PlaceBoreholeLabel. Drawn elements
 * can be gathered into a named group, and boreholes without a usable position are listed in an
 * error form shown at the end.
 */
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using PELTELIN.CADD.Bentley.Connect;
using PELTELIN.CADD.Common.Xml;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using static Bentley.DgnPlatformNET.DgnEC.CustomProperty;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.LinearGeometry;
using Element = Bentley.Interop.MicroStationDGN.Element;
using TextElement = Bentley.DgnPlatformNET.Elements.TextElement;
using Point3d = Bentley.Interop.MicroStationDGN.Point3d;
using Range3d = Bentley.Interop.MicroStationDGN.Range3d;
using Level = Bentley.Interop.MicroStationDGN.Level;
using ItemType = Bentley.DgnPlatformNET.DgnEC.ItemType;
using Alignment = Bentley.RalmeNo.GeometryModel.SDK.Alignment;
using GeometricModel = Bentley.RalmeNo.GeometryModel.SDK.GeometricModel;

namespace ORDGeotechnicalTools
{
    class PlaceBoreInPlan
    {  
        /// <summary>
        /// The active model must have a geographic coordinate system with a non-empty name and must
        /// be 2D before the form opens. Otherwise a warning box is shown and nothing else happens.
        /// </summary>
        public static void PlaceBoreholes()
        {
            GeographicCoordinateSystem GCS = Utilities.ComApp.ActiveModelReference.GetGCS(true);

            if (GCS != null && (!string.IsNullOrEmpty(GCS.Name)))
            {
                //check if model is 2 dimensional

                if (!Session.Instance.GetActiveDgnModel().GetModelInfo().Is3d)
                {
                    MessageCenter.Instance.ShowMessage(MessageType.Overview, "Loading Surface Data", "Loading Surface Data", MessageAlert.None);
                    // The wait cursor covers building the surface list. The form is then shown
                    // modeless, so this method returns while it is open.
                    Cursor.Current = Cursors.WaitCursor;
                    FormPlaceBoreInPlan frmBoreholeFromLocationData = new FormPlaceBoreInPlan();
                    Helper.BuildSurfaceComboBox(frmBoreholeFromLocationData.comboBoxSurface, frmBoreholeFromLocationData.radioButtonUseSurface);
                    Cursor.Current = Cursors.Default;
                    frmBoreholeFromLocationData.Show();
                }
                else
                {
                    MessageBox.Show("Current model is a 3D model, please change to a 2D plan model and rerun command", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
            else
            {
                MessageBox.Show("Current model has no coordinate system applied, please apply coordinate system and rerun command", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// Handles boreholes in list order, placing one cell and one label each. Position sources
        /// are tried in turn: lat/long, then northing/easting, then station/offset. drawnElements
        /// collects COM handles for optional grouping, and locationErrors collects boreholes that
        /// got no position.
        /// </summary>
        internal static void DrawBoreholes(BoreholeApplicationData boreholeApplicationData)
        {
            List<Element> drawnElements = new List<Element>();
            List<BoreHole> boreholes = boreholeApplicationData.boreHolesXMLData.BoreHoles;
            List<DataErrors> locationErrors = new List<DataErrors>();
            // alignment and alignmentName cache the last looked-up alignment, so consecutive
            // boreholes on the same alignment skip the model search.
            Alignment alignment = null;
            string alignmentName = string.Empty;
            // The item type is fetched or created once and reused for every placed cell.
            ItemType boreHoleItemType = ItemTypesHelper.GetOrCreateBoreHoleItemType("PELTELINGeotechData", "Borehole");
            // The whole loop sits in one try, so an exception on one borehole stops the ones after
            // it. Grouping and the error form still run afterwards with whatever was collected.
            try
            {
                int borholeCount = 0;
                foreach (BoreHole borehole in boreholes)
                {
                    borholeCount++;

                    string message = string.Format("Processing {0} ({1} of {2})", borehole.BoreholeId, borholeCount, boreholes.Count);

                    MessageCenter.Instance.ShowMessage(MessageType.Overview, message, message, MessageAlert.None);

                    string station = borehole.Station.Replace("+", "");
                    
                    Cursor.Current = Cursors.WaitCursor;

                    double northing = double.NaN;
                    double easting = double.NaN;

                    bool useLatLong = false;

                    // Lat/long takes precedence. Both strings must parse as doubles, and the GCS
                    // then converts them to plan coordinates, with Y used as northing and X as
                    // easting.
                    if (!string.IsNullOrEmpty(borehole.Location.Latitude) && !string.IsNullOrEmpty(borehole.Location.Longitude))
                    {
                        GeographicCoordinateSystem GCS = Utilities.ComApp.ActiveModelReference.GetGCS(true);
                        double lat;
                        double lon;
                        if (double.TryParse(borehole.Location.Latitude, out lat) && double.TryParse(borehole.Location.Longitude, out lon))
                        {

                            //Transform lat long to cartesian
                            GeoPoint3D inputGeoPoint = new GeoPoint3D();
                            inputGeoPoint.Latitude = lat;
                            inputGeoPoint.Longitude = lon;

                            //takes both lat long and Heigth but we are ignoring it
                            Point3d sourceEast_NorthPnt = GCS.CartesianFromLatLong(ref inputGeoPoint);
                            //get new points
                            northing = sourceEast_NorthPnt.Y;
                            easting = sourceEast_NorthPnt.X;
                            useLatLong = true;
                        }
                    }
                    // Northing/easting text is only used when lat/long did not produce a point.
                    if (!useLatLong && !string.IsNullOrEmpty(borehole.Location.Northing) && !string.IsNullOrEmpty(borehole.Location.Easting))
                    {
                        double.TryParse(borehole.Location.Northing, out northing);
                        double.TryParse(borehole.Location.Easting, out easting);
                    }

                    // Station/offset is the last resort, tried only when neither earlier source
                    // set a value.
                    if (double.IsNaN(northing) && double.IsNaN(easting))
                    {
                        if (borehole.Alignment != null)
                        {
                            // Searches again when nothing is cached or the borehole names a
                            // different alignment. A failed search leaves alignment null, so the
                            // next borehole with the same name searches again. The first geometric
                            // model holding that name wins.
                            if (alignment == null || borehole.Alignment != alignmentName)
                            {
                                message = "Retrieving alignment information for " + borehole.Alignment;
                                MessageCenter.Instance.ShowMessage(MessageType.Overview, message, message, MessageAlert.None);
                                ConsensusConnection cc = new ConsensusConnection(Session.Instance.GetActiveDgnModel());
                                IEnumerable<GeometricModel> gms = cc.GetAllGeometricModels();
                                foreach (GeometricModel gm in gms)
                                {
                                    alignment = gm.GetAlignmentByName(borehole.Alignment);
                                    if(alignment != null) break;
                                }
                                alignmentName = borehole.Alignment;
                            }

                            if(alignment != null)
                            {
                                // A null result leaves the coordinates NaN, so the borehole ends
                                // up in the error list.
                                NorthingEasting stationNorthingEasting = PlaceBoreInPlan.GetNorthingEastingFromStationOffset(borehole, alignment);
                                if(stationNorthingEasting!=null)
                                {
                                    northing = stationNorthingEasting.northing;
                                    easting = stationNorthingEasting.easting;
                                }
                            }
                        }
                    }
                    // Both coordinates must be numbers for anything to be drawn. Otherwise the
                    // borehole is recorded as an error.
                    if (!double.IsNaN(northing) && !double.IsNaN(easting))
                    {
                        NorthingEasting ne = new NorthingEasting();
                        ne.northing = northing;
                        ne.easting = easting;
                        //update lat long
                        Helper.LoadLatLong(borehole, ne);
                        borehole.Location.Easting = easting.ToString();
                        borehole.Location.Northing = northing.ToString();

                            DPoint3d origin = new DPoint3d(easting, northing, 0);
                            /*get elevation on terrain*/
                            if (boreholeApplicationData.UseSurfaceElevation)
                            {
                                if ((boreholeApplicationData.terrainSurface != null))
                                {

                                    //set northing and easting
                                    DPoint3d newPoint = new DPoint3d(GeometryHelper.ConvertMasterToMeter(easting), GeometryHelper.ConvertMasterToMeter(northing), 0);

                                    //test for validity of old elevation
                                    double oldEle = 0;
                                    double.TryParse(borehole.Location.Elevation, out oldEle);
                                    oldEle = GeometryHelper.ConvertMasterToMeter(oldEle);
                                    bool successElevationFind = false;
                                    //get new Elevation
                                    borehole.Location.Elevation = GeometryHelper.ConvertMeterToMaster(Helper.GetElevationOnSurfaceAtPoint(boreholeApplicationData.terrainSurface, newPoint, oldEle, ref successElevationFind)).ToString();
                                }
                            }
                           
                            double mastersPerMetric = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
                            DPoint3d textOrigin = new DPoint3d();
                            // Type matching ignores case: "auger" uses AugerBoreCell, "cone" uses
                            // CoreBoreCell, and any other value uses SPTBoreCell. A failed
                            // placement returns a null element, which is not collected.
                            if (borehole.Type.ToLower() == "auger")
                            {
                                textOrigin = PlaceCell(boreholeApplicationData.AugerBoreCell, boreholeApplicationData.cellLibrary, new DPoint3d(easting , northing, 0), boreholeApplicationData.cellScale, boreholeApplicationData.CellLevel, borehole, boreHoleItemType, out Element element);
                                if(element != null) drawnElements.Add(element);
                            }
                            else if (borehole.Type.ToLower() == "cone")
                            {
                                textOrigin = PlaceCell(boreholeApplicationData.CoreBoreCell, boreholeApplicationData.cellLibrary, new DPoint3d(easting, northing, 0), boreholeApplicationData.cellScale, boreholeApplicationData.CellLevel, borehole, boreHoleItemType, out Element element);
                                if (element != null) drawnElements.Add(element);
                            }
                            else
                            {
                                textOrigin = PlaceCell(boreholeApplicationData.SPTBoreCell, boreholeApplicationData.cellLibrary, new DPoint3d(easting, northing, 0), boreholeApplicationData.cellScale, boreholeApplicationData.CellLevel, borehole, boreHoleItemType, out Element element);
                                if (element != null) drawnElements.Add(element);
                            }



                            // The label goes at the point PlaceCell derives from the cell's range
                            // and is always added to the element list.
                            Element boreholeTextElement = PlaceBoreholeLabel(boreholeApplicationData, borehole.BoreholeId, textOrigin);
                            drawnElements.Add(boreholeTextElement);
                    }
                    
                    /*record in error list*/
                    else
                    {
                        DataErrors locationError = new DataErrors();
                        locationError.Borehole = borehole.BoreholeId;
                        locationError.Error = "Incomplete Location information";
                        locationErrors.Add(locationError);
                    }

                    
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error encountered: " + ex.Message);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }

            // Grouping happens only after the loop, over the elements collected up to that point.
            if (boreholeApplicationData.groupElements)
            {
                NamedGroupElement eleRefGroup = Helper.CreateNamedGroup(drawnElements, boreholeApplicationData.groupName);
            }

            // Runs even after an exception and shows nothing when the list is empty.
            ShowDataErrorForm(locationErrors);
        }

        /// <summary>
        /// Converts a borehole's station and offset to plan northing/easting along the alignment.
        /// The offset is read in master units and converted to meters for the linear geometry. The
        /// station is first corrected for station equations by the helper, and the resulting point
        /// is converted back to master units. Returns null when the alignment is null, the offset
        /// does not parse, or any step throws.
        /// </summary>
        internal static NorthingEasting GetNorthingEastingFromStationOffset(BoreHole boreHole, Alignment alignment)
        {
            if (alignment != null)
            {
                try
                {
                    if (alignment != null)
                    {
                        /*find stationOffset information to place boreholes if lat and longs or Northing and easting are not populated*/
                        double stationOffsetOffset;
                        if (double.TryParse(boreHole.Offset, out stationOffsetOffset))
                        {
                            double mastersPerMetric = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
                            double linearDraw = Helper.GetStationEquationCorrectedDistance(alignment, boreHole.Station);
                            LinearPoint LP = (LinearPoint)alignment.LinearGeometry.GetPointAtDistanceOffset(linearDraw, GeometryHelper.ConvertMasterToMeter(stationOffsetOffset));
                            double northing = GeometryHelper.ConvertMeterToMaster(LP.Coordinates.Y);
                            double easting = GeometryHelper.ConvertMeterToMaster(LP.Coordinates.X);
                            NorthingEasting ne = new NorthingEasting();
                            ne.northing = northing;
                            ne.easting = easting;
                            return ne;
                        }
                    }
                }
                catch
                {
                    return null;
                }
            }

            return null;
        }
        #region Draw Methods
        /*method to place text element*/
        private static Element PlaceBoreholeLabel(BoreholeApplicationData boreHoleApplicationData, string boreHoleID, DPoint3d textOrigin)
        {
            // Builds a text element showing the borehole ID in the named text style, setting the
            // style's color property to 2 and saving model settings first. It places the text at
            // textOrigin with Z forced to 0 and applies the text level with ByLevel symbology.
            // After adding it to the model, it returns the matching COM element.
            DgnTextStyle txtStyle = Helper.GetTextStyleByName(boreHoleApplicationData.TextStyleName);
            string msg = "textstyle active " + boreHoleApplicationData.TextStyleName;

            txtStyle.SetProperty(TextStyleProperty.Color, (uint)2);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            TextBlock txtBlock = new TextBlock(txtStyle, Session.Instance.GetActiveDgnModel());

            txtBlock.AppendText(boreHoleID);
            double rot;
            txtStyle.GetProperty(TextStyleProperty.Orientation, out rot);
            txtBlock.SetUserOrigin(new DPoint3d(textOrigin.X, textOrigin.Y, 0));
            TextElement txtEleBoreIDText = (TextElement)TextHandlerBase.CreateElement(null, txtBlock);
            
            Helper.SetElementProperties(txtEleBoreIDText, boreHoleApplicationData.TextLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");
            txtEleBoreIDText.AddToModel();

            ModelReference mRef = Utilities.ComApp.ActiveModelReference;
            Element COMelement;
            // The COM handle is fetched by element ID because drawnElements and the named group
            // hold COM elements.
            long id = (long)txtEleBoreIDText.ElementId;
            COMelement = (Element)mRef.GetElementByID(ref id);

            return COMelement;
        }

        /// <summary>
        /// Places one cell of the named definition at cellOrigin, with uniform scale and identity
        /// rotation, on the named level, and fills the borehole item type on it. Returns the high
        /// corner of the cell's range multiplied by UorPerMaster, which DrawBoreholes uses as the
        /// label origin. On any failure a message box names the cell, comElement is null and range
        /// keeps its default value.
        /// </summary>
        private static DPoint3d PlaceCell(string cellName, string cellLibraryName, DPoint3d cellOrigin, double scale, string levelName, BoreHole boreHole, ItemType itemType, out Element comElement)
        {
            Range3d range = new Range3d();
            Bentley.Interop.MicroStationDGN.Application app = Utilities.ComApp;
            // The cell library is attached on every call, before the cell is created, so the cell
            // name can be resolved from it.
            app.AttachCellLibrary(cellLibraryName, MsdConversionMode.Default);
            Point3d HolePt = new Point3d();
            HolePt.X = cellOrigin.X;
            HolePt.Y = cellOrigin.Y;
            HolePt.Z = cellOrigin.Z;
            Point3d scalePoint = new Point3d();
            scalePoint.X = scale;
            scalePoint.Y = scale;
            scalePoint.Z = scale;
            try
            {
                Matrix3d rotation = app.Matrix3dIdentity();
                CellElement cell = app.CreateCellElement2(cellName, ref HolePt, ref scalePoint, true, ref rotation);
                
                Level ele_level = app.ActiveDesignFile.Levels.Find(levelName, null);
                cell.Level = ele_level;
                app.ActiveModelReference.AddElement(cell);
                range = cell.Range;
                DgnModel currentModel = Session.Instance.GetActiveDgnModel();
                // The COM cell ID is turned into an ElementId so the same element can be found
                // through the DgnPlatform API, which the item type helper works with.
                Bentley.DgnPlatformNET.Elements.Element ancel = currentModel.FindElementById((ElementId)int.Parse(cell.ID.ToString()));
                Bentley.DgnPlatformNET.Elements.Element ancelIndex = ancel;
                ItemTypesHelper.PopulateBoreHoleItemType(itemType, ancelIndex, boreHole);

                ModelReference mRef = Utilities.ComApp.ActiveModelReference;
                Element COMelement;
                long id = (long)ancel.ElementId;
                
                COMelement = (Element)mRef.GetElementByID(ref id);
                comElement = COMelement;
            }
            catch(Exception e)
            {
                MessageBox.Show("Cellname: " + cellName + " not found\r\nError: " + e.Message);
                comElement = null;
            }
            double mastersPerMetric = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            return new DPoint3d(range.High.X * mastersPerMetric, range.High.Y * mastersPerMetric,0);
        }


        #endregion

        #region Form Stuff
        /// <summary>
        /// Shows a modeless grid of the boreholes that could not be placed, bound directly to the
        /// list. Nothing appears when the list is empty.
        /// </summary>
        internal static void ShowDataErrorForm(List<DataErrors> locationErrors)
        {
            if (locationErrors.Count > 0)
            {
                FormDataErrors formDataErrors = new FormDataErrors();
                //marry list of arrays to binding source
                BindingSource bindingSource1 = new BindingSource();
                bindingSource1.Add(locationErrors);

                //marry dataGrid to datasource
                formDataErrors.dataGridViewErrors.DataSource = locationErrors;
                formDataErrors.dataGridViewErrors.AutoResizeColumns(System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells);
                /*show form with loading errors*/
                formDataErrors.Show();
            }
        }
        #region Building ComboBoxes

        /// <summary>
        /// Fills the combo with the model's alignments, displaying each one's Name. When there are
        /// none, the combo is hidden instead.
        /// </summary>
        private static void BuildAlignmentComboBox(ComboBox alignmentComboBox)
        {
           List<Alignment> alignments = Alignments.GetAlignments();
            if (alignments.Count > 0)
            {
                alignmentComboBox.DataSource = new BindingSource(alignments, null);
                alignmentComboBox.DisplayMember = "Name";
            }

            //if there are no alignments in model, hide Alignment Dropdown
            if (alignments.Count < 1) alignmentComboBox.Visible = false;
        }

        /// <summary>
        /// Lists every scale definition, showing its name and using its prescale as the value, then
        /// preselects the entry named exactly 1"=30'. If that entry is absent, FindStringExact
        /// returns -1 and nothing is selected.
        /// </summary>
        private static void BuildScaleComboBox(ComboBox scaleComboBox)
        {
            List<Scale> ScaleObjects = new List<Scale>();
            ScaleIteratorOptions options = new ScaleIteratorOptions();
            ScaleCollection collection = new ScaleCollection(options);
            foreach (ScaleDefinition def in collection)
            {
                Scale newScale = new Scale();
                newScale.Name = def.Name;
                newScale.Value = def.Prescale;
                ScaleObjects.Add(newScale);
            }

            scaleComboBox.DataSource = ScaleObjects;
            scaleComboBox.DisplayMember = "Name";
            scaleComboBox.ValueMember = "Value";
            scaleComboBox.SelectedIndex = scaleComboBox.FindStringExact("1\"=30'");
        }
        #endregion
        #endregion
    }
}
