/*
 * Builds point annotations in the active MicroStation model from the window's inputs. CreateLabel
 * first runs ValidateCheckboxes and then ValidateValues. For each entry in Points it then draws a
 * two-segment leader, fills a text node with one line per checked option, and wraps leader and
 * text into a single cell placed at the point. Station and offset text come from
 * ComputeStationAndOffset, measured against the alignment chosen in ComboBoxAlignments. Latitude
 * and longitude are formatted by FormatAngle, which splits angles through calcDMS.
 */
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using System;

namespace ZalraDex
{
    /// <summary>
    /// Interaction logic for PointAnnotationWindow.xaml
    /// </summary>
    public partial class PointAnnotationWindow : System.Windows.Window
    {
        /// <summary>
        /// Validates the input values on the window and creates the label.
        /// </summary>
        /// <returns></returns>
        private bool CreateLabel()
        {
            // Each check shows its own message box before returning false. Stopping here means no
            // element is created when nothing is selected to annotate or a length field is not a
            // whole number.
            bool result = this.ValidateCheckboxes();
            if (result == false)
            {
                return false;
            }

            result = this.ValidateValues();
            if (result == false)
            {
                return false;
            }

            // The same interop application object is passed to CreateLeader and GetCellPoint and
            // used to build the text node and the cell.
            Bentley.Interop.MicroStationDGN.Application comApp = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;
            // Read once and applied to every point. Dividing by it turns stored coordinates into
            // master units: with 1000 units per master unit, an easting of 2500000 becomes 2500.
            double uorPerMaster = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

            foreach (PointInfo point in this.Points)
            {
                double easting = point.Easting;
                double northing = point.Northing;
                double elevation = point.Elevation;

                easting /= uorPerMaster;
                northing /= uorPerMaster;
                elevation /= uorPerMaster;

                // The text boxes are parsed again for each point. ValidateValues has already
                // confirmed they hold whole numbers, so Double.Parse succeeds here.
                double lead1Length = Double.Parse(TextBoxLeader1Length.Text);
                double lead2Length = Double.Parse(TextBoxLeader2Length.Text);
                double textOffset = Double.Parse(TextBoxTextOffset.Text);

                // The leader and the cell origin both start at (easting, northing, 0). All
                // geometry sits at zero Z, and elevation appears only as text.
                LineElement leader = this.CreateLeader(lead1Length, lead2Length, northing, easting, comApp);
                Point3d cellPoint = this.GetCellPoint(lead1Length, lead2Length, northing, easting, comApp);

                // 0.78539816 radians is a quarter of pi, so width is about 0.7071 times Leader 1
                // Length. With a length of 10, the first leader segment rises 7.071 in both X and
                // Y, the same figure CreateLeader uses.
                double width = Math.Sin(0.78539816) * lead1Length;

                // Makes the named style active through a key-in, sets its justification to
                // left-top and saves the model settings. This repeats for every point before the
                // text node is created.
                string name = "PELTELIN (Small)";
                TextStyle textStyle = Utilities.ComApp.ActiveDesignFile.TextStyles.Find(name, null);
                string str = "textstyle active \"" + textStyle.Name + "\"";
                Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendKeyin(str);
                textStyle.Justification = MsdTextJustification.msdTextJustificationLeftTop;
                Session.Instance.GetActiveDgnModel().SaveModelSettings();
                // Text height is scaled by the sheet's annotation scale factor, and half of it is
                // added to Y below. For example, a style height of 2 at scale 50 gives 100, which
                // raises the origin by 50.
                double annoScale = Utilities.ComApp.ActiveModelReference.GetSheetDefinition().AnnotationScaleFactor;
                double annotationHeight = textStyle.Height * annoScale;

                // Example: point (500, 200) with leader lengths 10 and 20, text offset 5 and
                // scaled height 100 gives an origin of about (532.071, 257.071). That is past the
                // end of the horizontal leader by the text offset and raised by half the scaled
                // height.
                Point3d textOrigin = comApp.Point3dFromXYZ(easting + width + lead2Length + textOffset, northing + width + annotationHeight / 2, 0);
                Matrix3d rotation = comApp.Matrix3dIdentity();

                TextNodeElement tn = comApp.CreateTextNodeElement2(null, ref textOrigin, ref rotation, false, null);
                // The text is placed on the level whose number is 0 in the active design file.
                tn.Level = comApp.ActiveDesignFile.Levels.FindByNumber(0);

                // Each enabled item appends a line at TextLinesCount + 1, so lines stack in the
                // order of these blocks: name, description, station, offset, elevation, northing
                // then easting, latitude then longitude, grid scale factor.
                if (CheckBoxAnnoPointName.IsChecked == true)
                {
                    // Prefix, value and suffix are joined with single spaces, so an empty prefix
                    // still leaves a leading space.
                    tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxPointNamePrefix.Text + " " + point.PointName + " " + this.TextBoxPointNameSuffix.Text);
                }

                if (CheckBoxAnnoPointDescription.IsChecked == true)
                {
                    tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxPointDescPrefix.Text + " " + point.PointDescription + " " + this.TextBoxPointDescSuffix.Text);
                }

                if (CheckBoxAnnoStation.IsChecked == true || CheckBoxAnnoOffset.IsChecked == true)
                {
                    // With no alignment chosen the method shows a message and returns false. Cells
                    // already added for earlier points stay in the model, and ButtonApply_Click
                    // keeps the window open.
                    if (ComboBoxAlignments.SelectedItem != null)
                    {
                        AlignmentInfo selectedAlignment = (AlignmentInfo)ComboBoxAlignments.SelectedItem;
                        // Computed once per point and shared by the station and offset lines:
                        // Item1 is the station, Item2 the formatted offset.
                        Tuple<string, string> stationAndOffset = ComputeStationAndOffset(selectedAlignment, point);

                        if (CheckBoxAnnoStation.IsChecked == true)
                        {
                            tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxStationPrefix.Text + " " + stationAndOffset.Item1 + " " + this.TextBoxStationSuffix.Text);
                        }

                        if (CheckBoxAnnoOffset.IsChecked == true)
                        {
                            DPoint3d sidePt = new DPoint3d();
                            sidePt.X = GeometryHelper.ConvertUORToMeter(point.Easting);
                            sidePt.Y = GeometryHelper.ConvertUORToMeter(point.Northing);
                            LinearPoint sideHit = selectedAlignment.Alignment.LinearGeometry.ProjectPointOnPerpendicular(sidePt);
                            // The side comes from the sign of the same offset that
                            // ComputeStationAndOffset formats, using the extension offset when the
                            // projection falls beyond the alignment's ends.
                            int offsetSide = Math.Sign(sideHit.IsOnExtension ? sideHit.OffsetOnExtension : sideHit.Offset);
                            if (CheckBoxUsePrefixSuffixForSide.IsChecked == true)
                            {
                                // A negative sign picks the left-side texts; zero or positive
                                // picks the right-side texts.
                                if (offsetSide < 0) //LeftOffsets are negative
                                {
                                    tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxOffsetPrefix.Text + " " + this.TextBoxLeftSidePrefix.Text + " " + stationAndOffset.Item2 + " " + this.TextBoxOffsetSuffix.Text + " " + this.TextBoxLeftSideSuffix.Text);
                                }
                                else
                                {
                                    tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxOffsetPrefix.Text + " " + this.TextBoxRightSidePrefix.Text + " " + stationAndOffset.Item2 + " " + this.TextBoxOffsetSuffix.Text + " " + this.TextBoxRightSideSuffix.Text);
                                }
                            }
                            else
                            {
                                tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxOffsetPrefix.Text + " " + stationAndOffset.Item2 + " " + this.TextBoxOffsetSuffix.Text);
                            }
                        }
                    }
                    else
                    {
                        System.Windows.MessageBox.Show("An Alignment must be selected to annotate station and offset.", "Missing Alignment", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information);
                        return false;
                    }
                }

                if (CheckBoxAnnoElevation.IsChecked == true)
                {
                    // The elevation is already in master units and is printed with default number
                    // formatting, not rounded.
                    tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxElevationPrefix.Text + " " + elevation.ToString() + " " + this.TextBoxElevationSuffix.Text);
                }

                if (CheckBoxAnnoCoordinates.IsChecked == true)
                {
                    tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxNorthingPrefix.Text + " " + northing.ToString() + " " + this.TextBoxNorthingSuffix.Text);
                    tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxEastingPrefix.Text + " " + easting.ToString() + " " + this.TextBoxEastingSuffix.Text);
                }

                if (CheckBoxAnnoLatLong.IsChecked == true)
                {
                    // Without a geographic coordinate system both values stay -1 and are printed
                    // as plain -1, bypassing FormatAngle.
                    GeographicCoordinateSystem gcs = comApp.ActiveModelReference.GetGCS(true);
                    double latitude = -1.0;
                    double longitude = -1.0;
                    string formattedLatitude, formattedLongitude;
                    if (gcs != null)
                    {
                        Point3d pt = new Point3d();
                        pt.Y = northing;
                        pt.X = easting;
                        pt.Z = elevation;

                        // The conversion takes master-unit coordinates, including elevation as Z.
                        GeoPoint3D loc = gcs.LatLongFromMasterUnits(ref pt);
                        latitude = loc.Latitude;
                        formattedLatitude = this.FormatAngle(latitude);
                        longitude = loc.Longitude;
                        formattedLongitude = this.FormatAngle(longitude);
                    }
                    else
                    {
                        formattedLatitude = latitude.ToString();
                        formattedLongitude = longitude.ToString();
                    }

                    tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxLatitudePrefix.Text + " " + formattedLatitude + " " + this.TextBoxLatitudeSuffix.Text);
                    tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxLongitudePrefix.Text + " " + formattedLongitude + " " + this.TextBoxLongitudeSuffix.Text);
                }

                if (CheckBoxAnnoGridScaleFactor.IsChecked == true)
                {
                    GeographicCoordinateSystem gcs = comApp.ActiveModelReference.GetGCS(true);
                    // Without a geographic coordinate system the line is still added, with only
                    // the prefix and suffix around an empty value.
                    string formattedScale = string.Empty;
                    if (gcs != null)
                    {
                        Point3d pt = new Point3d();
                        pt.Y = northing;
                        pt.X = easting;
                        pt.Z = easting;
                        GeoPoint3D loc = gcs.LatLongFromMasterUnits(ref pt);
                        // The scale is printed with eight decimals, for example 0.99996000.
                        formattedScale = gcs.GetGridScale(ref loc).ToString("0.00000000");
                    }

                    tn.InsertTextLine(tn.TextLinesCount + 1, this.TextBoxGridScaleFactorPrefix.Text + " " + formattedScale + " " + this.TextBoxGridScaleFactorSuffix.Text);
                }

                // The leader and the text node become one cell whose origin is cellPoint. Each
                // point therefore yields a single element, added to the active model and redrawn
                // immediately.
                Element[] elements = new Element[] { leader, (Element)tn };
                CellElement cell = comApp.CreateCellElement1("_RW_Baseline_Coordinates_NE", ref elements, ref cellPoint, true);

                // The View Independent checkbox is mapped directly onto the cell's IsSnappable
                // flag.
                if (this.CheckBoxViewIndependent.IsChecked == true)
                {
                    cell.IsSnappable = true;
                }
                else
                {
                    cell.IsSnappable = false;
                }

                comApp.ActiveModelReference.AddElement(cell);
                cell.Redraw(MsdDrawingMode.msdDrawingModeNormal);
            }

            // Reached only after every point has its cell. The true result is what lets
            // ButtonApply_Click close the window.
            return true;
        }

        /// <summary>
        /// Validates that at least one of the checkboxes are checked.
        /// </summary>
        /// <returns></returns>
        private bool ValidateCheckboxes()
        {
            // Turns true if any of the eight annotation checkboxes is checked. The
            // view-independent and side prefix/suffix options do not count, and because IsChecked
            // is nullable only an explicit true counts.
            bool result = false;

            if (this.CheckBoxAnnoPointName.IsChecked == true)
            {
                result = true;
            }

            if (this.CheckBoxAnnoPointDescription.IsChecked == true)
            {
                result = true;
            }

            if (this.CheckBoxAnnoStation.IsChecked == true)
            {
                result = true;
            }

            if (this.CheckBoxAnnoOffset.IsChecked == true)
            {
                result = true;
            }

            if (this.CheckBoxAnnoElevation.IsChecked == true)
            {
                result = true;
            }

            if (this.CheckBoxAnnoCoordinates.IsChecked == true)
            {
                result = true;
            }

            if (this.CheckBoxAnnoLatLong.IsChecked == true)
            {
                result = true;
            }

            if (this.CheckBoxAnnoGridScaleFactor.IsChecked == true)
            {
                result = true;
            }

            if (result == false)
            {
                System.Windows.MessageBox.Show("Please select the values to be annotated.", "No Item Selected", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information);
            }

            return result;
        }

        /// <summary>
        /// Validates that the input for Text Offset, Leader 1 Length, and Leader 2 Length are numeric.
        /// </summary>
        /// <returns></returns>
        private bool ValidateValues()
        {
            // int.TryParse accepts only whole numbers, so text such as 2.5 or blank text is
            // rejected, while negative values such as -5 pass. The checks run in order (leader 1,
            // leader 2, text offset) and stop at the first failure with its own message.
            int valueOne;
            if (!int.TryParse(this.TextBoxLeader1Length.Text, out valueOne) || string.IsNullOrEmpty(this.TextBoxLeader1Length.Text))
            {
                System.Windows.MessageBox.Show("Leader 1 Length must be a number value", "Incorrect Value", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information);
                return false;
            }

            int valueTwo;
            if (!int.TryParse(this.TextBoxLeader2Length.Text, out valueTwo) || string.IsNullOrEmpty(this.TextBoxLeader2Length.Text))
            {
                System.Windows.MessageBox.Show("Leader 2 Length must be a number value", "Incorrect Value", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information);
                return false;
            }

            int offset;
            if (!int.TryParse(this.TextBoxTextOffset.Text, out offset) || string.IsNullOrEmpty(this.TextBoxTextOffset.Text))
            {
                System.Windows.MessageBox.Show("Text Offset must be a number value", "Incorrect Value", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Creates the line elements for the annotation.
        /// </summary>
        /// <param name="lead1Length"></param>
        /// <param name="lead2Length"></param>
        /// <param name="northing"></param>
        /// <param name="easting"></param>
        /// <param name="comApp"></param>
        /// <returns></returns>
        private LineElement CreateLeader(double lead1Length, double lead2Length, double northing, double easting, Bentley.Interop.MicroStationDGN.Application comApp)
        {
            // Three vertices: the point itself, a corner offset by width in X and Y, and an end
            // lead2Length further in X. From (0, 0) with lengths 10 and 20 this gives (0, 0),
            // (7.071, 7.071) and (27.071, 7.071). Any exception yields null instead.
            try
            {
                double width;
                width = Math.Sin(0.78539816) * (double)lead1Length;

                Point3d[] leaderArray = new Point3d[3];
                Point3d ptStart = comApp.Point3dFromXYZ(easting, northing, 0);
                Point3d ptMid = comApp.Point3dFromXYZ(easting + width, northing + width, 0);
                Point3d ptEnd = comApp.Point3dFromXYZ(easting + width + lead2Length, northing + width, 0);
                leaderArray[0] = ptStart;
                leaderArray[1] = ptMid;
                leaderArray[2] = ptEnd;
                LineElement leader = Utilities.ComApp.CreateLineElement1(null, ref leaderArray);
                return leader;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the origin of the cell element, which is the start point of the leader.
        /// </summary>
        /// <param name="lead1Length"></param>
        /// <param name="lead2Length"></param>
        /// <param name="northing"></param>
        /// <param name="easting"></param>
        /// <param name="comApp"></param>
        /// <returns></returns>
        private Point3d GetCellPoint(double lead1Length, double lead2Length, double northing, double easting, Bentley.Interop.MicroStationDGN.Application comApp)
        {
            double width;
            width = Math.Sin(0.78539816) * (double)lead1Length;

            Point3d ptStart = comApp.Point3dFromXYZ(easting, northing, 0);
            Point3d ptMid = comApp.Point3dFromXYZ(easting + width, northing + width, 0);
            Point3d ptMidTwo = comApp.Point3dFromXYZ(easting + width, northing + width, 0);
            Point3d ptEnd = comApp.Point3dFromXYZ(easting + width + lead2Length, northing + width, 0);

            // Only ptStart determines the returned value, which matches the first vertex built by
            // CreateLeader.
            Point3d cellPoint = ptStart;
            comApp.CreateLineElement2(null, ref ptStart, ref ptMid);
            comApp.CreateLineElement2(null, ref ptMidTwo, ref ptEnd);

            return cellPoint;

        }

        /// <summary>
        /// Adjusts the formatting of the angle based on the combo box selection for decimal, DMS, or DM.SS format.
        /// </summary>
        /// <param name="coordinate"></param>
        /// <returns></returns>
        private string FormatAngle(double coordinate)
        {
            // The format is chosen by comparing the selected item's content text. If it matches
            // none of the three strings, an empty string is returned.
            System.Windows.Controls.ComboBoxItem comboBoxItem = ComboBoxAngleFormat.Items[ComboBoxAngleFormat.SelectedIndex] as System.Windows.Controls.ComboBoxItem;

            string formattedCoordinate = "";
            if (comboBoxItem.Content.ToString() == "DD.DDDD")
            {
                // Shows up to nine decimals with trailing zeros dropped. A value under 1 gets no
                // leading zero, so 0.5 prints as .5.
                formattedCoordinate = coordinate.ToString("##.#########");
            }

            if (comboBoxItem.Content.ToString() == "DD^MM'SS\"")
            {
                // Example: 45.5125 splits into 45, 30 and about 45, printed as 45, then character
                // 176, then 30'45".
                var valueDMS = calcDMS(coordinate);
                formattedCoordinate = String.Format("{0}{1}{2}'{3}\"", valueDMS.Item1.ToString(), (char)176, valueDMS.Item2.ToString("00"), valueDMS.Item3.ToString("00.######"));
            }

            if (comboBoxItem.Content.ToString() == "DD.MMSS")
            {
                var valueDMS = calcDMS(coordinate);
                // Seconds are multiplied by 10000 and padded to six digits, and minutes keep two
                // digits, so 45.5125 prints as 45.30450000.
                formattedCoordinate = String.Format("{0}.{1}{2}", valueDMS.Item1.ToString(), valueDMS.Item2.ToString("00"), (valueDMS.Item3 * 10000).ToString("000000"));
            }

            return formattedCoordinate;
        }

        /// <summary>
        /// Helper method to split the decimal into degrees, minutes, and seconds.
        /// </summary>
        /// <param name="coordinate"></param>
        /// <returns></returns>
        private Tuple<double, double, double> calcDMS(double coordinate)
        {
            // Truncation keeps the sign only on degrees, while minutes and seconds are absolute.
            // So -45.5125 gives -45, 30 and about 45, and the fraction of a minute becomes
            // seconds.
            double degrees = Math.Truncate(coordinate);
            double val = ((coordinate - degrees) * 60);
            double minutes = Math.Abs(Math.Truncate(val));
            double seconds = Math.Abs((val - Math.Truncate(val)) * 60);

            return Tuple.Create(degrees, minutes, seconds);
        }

        /// <summary>
        /// Utilizes the GeometryHelper methods to compute a stationing and offset.
        /// </summary>
        /// <param name="alignmentInfo"></param>
        /// <param name="pointInfo"></param>
        /// <returns></returns>
        private Tuple<string, string> ComputeStationAndOffset(AlignmentInfo alignmentInfo, PointInfo pointInfo)
        {
            // Easting and northing are converted with GeometryHelper.ConvertUORToMeter, and Z
            // stays zero. The station comes from GeometryHelper.GetStation, and the offset from a
            // perpendicular projection onto the alignment's linear geometry.
            Alignment alignment = alignmentInfo.Alignment;
            DPoint3d pt = new DPoint3d();
            pt.X = GeometryHelper.ConvertUORToMeter(pointInfo.Easting);
            pt.Y = GeometryHelper.ConvertUORToMeter(pointInfo.Northing);
            string stationation = GeometryHelper.GetStation(alignment, pt);
            LinearPoint hitPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(pt);
            double offset = hitPoint.Offset;
            // Beyond the alignment's ends the extension offset is used. CreateLabel applies the
            // same rule when it picks the left or right side.
            if (hitPoint.IsOnExtension)
            {
                offset = hitPoint.OffsetOnExtension;
            }
            string finalOffset = GeometryHelper.FormatDistance(offset);
            return Tuple.Create(stationation, finalOffset);
        }
    }
}
