/*
 * Static helpers for a geotechnical borehole tool that read the active design file and model from
 * the current session. Text styles are found by name in the active file and then in library files,
 * and new elements get a level, color and weight. Terrain surfaces from every geometric model are
 * bound to a WinForms combo box and draped to read elevations, and a borehole's northing and
 * easting are turned into latitude and longitude through the model's geographic coordinate system.
 * Station text is cleaned by StripStationAlphaChars before GetStationEquationCorrectedDistance
 * maps it onto distance along an alignment, and CreateNamedGroup gathers created elements into a
 * named group with a unique name.
 */
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.GeoCoordinatesNET;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using Bentley.TerrainModelNET;
using PELTELIN.CADD.Bentley.Connect;
using PELTELIN.CADD.Common.Xml;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using BCOM = Bentley.Interop.MicroStationDGN;
using BModel = Bentley.RalmeNo.SDK;

namespace ORDGeotechnicalTools
{
    /// <summary>
    /// Holds no fields, so every call reads the session's current file, model and application state
    /// afresh.
    /// </summary>
    internal class Helper
    {
        /// <summary>
        /// Returns the first style whose name matches ignoring case, or null when neither the
        /// active file nor any library file has one; a null textStyleName throws at ToLower.
        /// </summary>
        public static DgnTextStyle GetTextStyleByName(string textStyleName)
        {
            DgnTextStyle textStyle = null;

            //Find the text style name in the current DGN file
            DgnFile dgnFile = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnFile();
            TextStyleCollection textStyles = dgnFile.GetTextStyles();
            foreach (DgnTextStyle style in textStyles)
            {
                // Both sides are lowercased, so "Borehole Label" matches "BOREHOLE LABEL".
                if (style.Name.ToLower() == textStyleName.ToLower())
                {
                    textStyle = style;
                    break;
                }
            }
            // Libraries are searched only when the active file has no match, so a style in the
            // active file wins over a library style of the same name.
            if (textStyle == null)
            {
                //Find the text style name in text style libraries
                DgnLibSelector special = (DgnLibSelector)1024;
                // The iterator yields the library files chosen by the selector above, and they are
                // searched in the order it yields them.
                DgnLibIterator iterator = new DgnLibIterator(special);
                foreach (DgnFile libDgnFile in iterator)
                {
                    Bentley.DgnPlatformNET.StatusInt status = Bentley.DgnPlatformNET.StatusInt.Error;
                    // Each library file is loaded before its text styles are read.
                    libDgnFile.LoadDgnFile(out status);
                    TextStyleCollection libTextStyles = libDgnFile.GetTextStyles();
                    string libFileName = libDgnFile.GetFileName();
                    foreach (DgnTextStyle libStyle in libTextStyles)
                    {
                        if (libStyle.Name.ToLower() == textStyleName.ToLower())
                        {
                            // The first library hit returns at once, so with duplicate names
                            // across libraries the iteration order decides which one wins.
                            return libStyle;
                        }
                    }
                }
            }
            return textStyle;
        }

        /// <summary>
        /// Configures an ElementPropertiesSetter with the level looked up by name in the active
        /// file's level cache, the given color and weight, and a by-level line style, then applies
        /// them to the element.
        /// </summary>
        public static void SetElementProperties(DisplayableElement element, string levelName, uint color, uint weight, string lineStyleName)
        {
            //https://communities.bentley.com/products/microstation/w/microstation_ideliveryblog/39177/access-shared-libraries-from-net-part-2-of-4
            ElementPropertiesSetter properties = new ElementPropertiesSetter();
            FileLevelCache levelCache = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnFile().GetLevelCache();
            LevelHandle level = levelCache.GetLevelByName(levelName, true);
            properties.SetLevel(level.LevelId);
            properties.SetColor(color);
            properties.SetWeight(weight);
            // The line style follows the level's style rather than a named style.
            properties.SetLinestyle((int)SymbologyValue.StyleByLevel, null);
            LsSystemMap sysMap = LsSystemMap.GetSystemMap();
            LsMapEntriesCollection lsCollection = sysMap.GetLsMapEntries();
            // The setter calls above only configure the setter; nothing changes on the element
            // until Apply runs.
            properties.Apply(element);
        }

        public static List<string> GetAlignmentNames()
        {
            List<string> names = new List<string>();
            return names;
        }

        /// <summary>
        /// With at least one surface, the combo is shown and bound, and the surface radio button is
        /// enabled. With none, the combo is hidden and the radio button is disabled, so the surface
        /// option cannot be chosen.
        /// </summary>
        public static void BuildSurfaceComboBox(ComboBox surfaceComboBox, RadioButton radioButtonUseSurface)
        {
            List<TerrainSurface> terrainSurfaces = Helper.GetTerrainSurfaces();
            if (terrainSurfaces.Count > 0)
            {
                surfaceComboBox.Visible = true;
                // The bound items are TerrainSurface objects, so SelectedItem gives the surface
                // itself. DisplayMember makes the list show each surface's Name.
                surfaceComboBox.DataSource = new BindingSource(terrainSurfaces, null);
                surfaceComboBox.DisplayMember = "Name";
                radioButtonUseSurface.Enabled = true;
            }
            else 
            {
                surfaceComboBox.Visible = false;
                radioButtonUseSurface.Enabled = false;
            }
        }

        /// <summary>
        /// Walks every geometric model reachable through a connection on the active model and keeps
        /// one surface per name. If two models both hold "Existing Ground", only the first one met
        /// is returned.
        /// </summary>
        private static List<TerrainSurface> GetTerrainSurfaces()
        {
            Dictionary<string, TerrainSurface> terrainSurfaces = new Dictionary<string, TerrainSurface>();
            BModel.ConsensusConnection modelConnection = new BModel.ConsensusConnection(Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel());
            foreach (GeometricModel item in modelConnection.GetAllGeometricModels().ToList())
            {
                foreach (TerrainSurface surface in item.TerrainSurfaces)
                {
                    // The cast exposes Name. The dictionary uses the default comparer, so names
                    // that differ only in case count as different surfaces.
                    if (!terrainSurfaces.ContainsKey(((Bentley.RalmeNo.GeometryModel.SDK.NamedModelEntity)surface).Name))
                    {
                        terrainSurfaces.Add(((Bentley.RalmeNo.GeometryModel.SDK.NamedModelEntity)surface).Name, surface);
                    }
                }
            }
            List<TerrainSurface> surfaces = new List<TerrainSurface>();
            foreach (KeyValuePair<string, TerrainSurface> pair in terrainSurfaces)
            {
                surfaces.Add(pair.Value);
            }
            return surfaces;
        }

        /// <summary>
        /// Starts from storedElevation and replaces it only when the draped point reports a
        /// "triangle" code. Then surfaceFound is true. Otherwise storedElevation comes back with
        /// surfaceFound false. For example, stored 100 with a hit at Z 97.3 returns 97.3, and a
        /// miss returns 100.
        /// </summary>
        public static double GetElevationOnSurfaceAtPoint(TerrainSurface terrainSurface, DPoint3d coordinates, double storedElevation, ref bool surfaceFound)
        {
            double elevation = storedElevation;
            //Check surface for exsiting information
                //get elevation of surface at coordinates and write to elevation
                DTMDrapedPoint drapedPoint = terrainSurface.DTM?.DrapePoint(coordinates);
                // A surface with a null DTM makes drapedPoint null through the ?. operator, so it
                // is handled like a point off the surface.
                if (drapedPoint != null && drapedPoint.Code.ToString().ToLower() == "triangle")
                {
                    elevation = drapedPoint.Coordinates.Z;
                    surfaceFound = true;
                }
                else 
                {
                    surfaceFound = false;
                }
            return elevation;
        }

        public static void LoadLatLong(BoreHole boreHole, NorthingEasting northingEasting)
        {
            double scale = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            DgnGCS gcs = DgnGCS.FromModel(Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel(), true);

            DPoint3d coords = new DPoint3d(northingEasting.easting * scale, northingEasting.northing * scale, 0);
            // The COM point takes easting as X and northing as Y in master units, unscaled, which
            // is the form LatLongFromMasterUnits takes.
            BCOM.Point3d point;
            point.X = northingEasting.easting;
            point.Y = northingEasting.northing;
            point.Z = 0;

            Bentley.Interop.MicroStationDGN.Application app = Utilities.ComApp;
            GeographicCoordinateSystem comGcs = app.ActiveModelReference.GetGCS(true);

            // If the model has no coordinate system or it has no name, the borehole's latitude and
            // longitude are left unchanged.
            if (comGcs != null && !string.IsNullOrEmpty(comGcs.Name))
            {
                BCOM.GeoPoint3D coordinatePoint = comGcs.LatLongFromMasterUnits(ref point);
                // ToString uses the current culture's number format, and a degree sign is appended
                // to the text.
                boreHole.Location.Latitude = coordinatePoint.Latitude.ToString() + "°";
                boreHole.Location.Longitude = coordinatePoint.Longitude.ToString() + "°";
            }
        }

        /// <summary>
        /// A null alignment gives 0. On the parsing paths shown, "+" and spaces are removed and the
        /// rest is parsed, so "12+34.5" gives 1234.5. Unparsable text gives 0. No start station is
        /// subtracted, so the result is the numeric station value itself.
        /// </summary>
        public static double GetDistanceAlongAlignment(Alignment alignment, string stationString)
        {
            double distanceAlong = 0;

            if (alignment != null)
            {
                List<StationEquation> equations = alignment.Stationing.StationEquations.ToList();
                //read the stations from the xml file. This may be a greater than 2 digit number with an A,B,C suffix.

                //if there are no station equations then look for an A or B and strip it. We currently do not support A and B stationing on the ends of the alignment.
                if (equations.Count() > 0)
                {
                    stationString = stationString.TrimStart();
                    // Collects the leading letters only, so "B12+00" gives "B" and "12+00" gives
                    // an empty string.
                    string alphaChars = new string(stationString.TakeWhile(p => char.IsLetter(p)).ToArray());

                    if (string.IsNullOrEmpty(alphaChars))
                    {
                        stationString = stationString.Replace("+", string.Empty).Replace(" ", string.Empty);
                        if (double.TryParse(stationString, out distanceAlong))
                        {
                            return distanceAlong;
                        }
                        else
                        {
                            return 0;
                        }
                    }

                    foreach (StationEquation equation in equations)
                    {
                        if (equation.Name.ToLower() == alphaChars.ToLower())
                        {
                        }
                    }
                }
                else
                {
                    stationString = stationString.Replace("+", string.Empty).Replace(" ", string.Empty);
                    if (double.TryParse(stationString, out distanceAlong))
                    {
                        return distanceAlong;
                    }
                    else
                    {
                        return 0;
                    }
                }
            }
            return distanceAlong;
        }

        /// <summary>
        /// Builds station ranges from the station equations and maps the station into the range
        /// that holds it. Each range pairs a distance span with a station span of the same
        /// converted length. The first range runs from distance 0 to the first equation, starting
        /// at StartStation. Each equation then starts a range that ends at the next equation, and
        /// the last one ends at the alignment length. The alignment must be non-null.
        /// </summary>
        public static double GetStationEquationCorrectedDistance(Alignment alignment, string stationString) 
        {
            double distanceAlong = 0;
            List<StationEquation> equations = new List<StationEquation>();
            if (alignment.Stationing != null && alignment.Stationing.StationEquations != null && alignment.Stationing.StationEquations.Count() > 0)
            {
                equations = alignment.Stationing.StationEquations.ToList();
                StationEquation[] equationsArray = alignment.Stationing.StationEquations.ToArray();
                List<StationEquationStartEnd> stationEquations = new List<StationEquationStartEnd>();
                StationEquationStartEnd stationEquationStartEnd = new StationEquationStartEnd();
                StationEquation stationEquation = equationsArray[0];
                stationEquationStartEnd.startDistanceAlong = 0;
                stationEquationStartEnd.endDistanceALong = equationsArray[0].DistanceAlong;
                stationEquationStartEnd.startEquationStation = GeometryHelper.ConvertMeterToMaster(alignment.Stationing.StartStation);
                stationEquationStartEnd.endEquationStation = GeometryHelper.ConvertMeterToMaster(alignment.Stationing.StartStation) + GeometryHelper.ConvertMeterToMaster(equationsArray[0].DistanceAlong);
                stationEquations.Add(stationEquationStartEnd);
                // With StartStation 0, one equation at distance 100 with EquivalentStation 200,
                // length 300, and conversions read as 1:1, the ranges are distance 0–100 for
                // stations 0–100 and distance 100–300 for stations 200–400.
                for (int i = 0; i < alignment.Stationing.StationEquations.Count(); i++)
                {
                    stationEquationStartEnd = new StationEquationStartEnd();
                    stationEquation = equationsArray[i];
                    // we are at the last station equation. We need to get the last station on the alignment. 
                    // We may not get matches if the station is greater than the last station on the alignment
                    if (i == alignment.Stationing.StationEquations.Count() - 1)
                    {
                        stationEquationStartEnd.startDistanceAlong = equationsArray[i].DistanceAlong;
                        stationEquationStartEnd.endDistanceALong = alignment.LinearGeometry.Length;
                        stationEquationStartEnd.startEquationStation = GeometryHelper.ConvertMeterToMaster(equationsArray[alignment.Stationing.StationEquations.Count() - 1].EquivalentStation);
                        stationEquationStartEnd.endEquationStation = stationEquationStartEnd.startEquationStation + GeometryHelper.ConvertMeterToMaster(stationEquationStartEnd.endDistanceALong- stationEquationStartEnd.startDistanceAlong);
                        stationEquations.Add(stationEquationStartEnd);
                    }
                    else
                    {
                        stationEquationStartEnd.startDistanceAlong = equationsArray[i].DistanceAlong;
                        stationEquationStartEnd.endDistanceALong = equationsArray[i + 1].DistanceAlong;
                        stationEquationStartEnd.startEquationStation = GeometryHelper.ConvertMeterToMaster(equationsArray[i].EquivalentStation);
                        stationEquationStartEnd.endEquationStation = stationEquationStartEnd.startEquationStation + GeometryHelper.ConvertMeterToMaster(stationEquationStartEnd.endDistanceALong - stationEquationStartEnd.startDistanceAlong);
                        stationEquations.Add(stationEquationStartEnd);
                    }
                }
                stationString = Helper.StripStationAlphaChars(stationString);
                double station = 0;
                // If parsing fails, station is left at 0 and is still matched against the ranges.
                double.TryParse(stationString, out station);
                // now loop over our station equation dictionary and see if our stationString is in the range given by the current equation
                double distanceAlongCorrectedForStationEquations = 0;
                foreach (StationEquationStartEnd stationEquationStartEnd1 in stationEquations)
                {
                    // Both ends are inclusive, so a station on a shared boundary goes to the
                    // earlier range. In the example above, station 250 gives 100 + 50 = 150.
                    if (station>=stationEquationStartEnd1.startEquationStation && station <= stationEquationStartEnd1.endEquationStation) 
                    {
                        distanceAlongCorrectedForStationEquations = stationEquationStartEnd1.startDistanceAlong + GeometryHelper.ConvertMasterToMeter(station - stationEquationStartEnd1.startEquationStation);
                        return distanceAlongCorrectedForStationEquations;
                    }
                }
                // we did not find a match
                foreach (StationEquationStartEnd stationEquationStartEnd1 in Enumerable.Reverse(stationEquations))
                {
                    if (station >= stationEquationStartEnd1.startEquationStation)
                    {
                        distanceAlongCorrectedForStationEquations = stationEquationStartEnd1.startDistanceAlong + GeometryHelper.ConvertMasterToMeter(station - stationEquationStartEnd1.startEquationStation);
                        return distanceAlongCorrectedForStationEquations;
                    }
                }
            }
            else 
            {
                //no station equations in the alignment
                stationString = stationString.Replace("+", string.Empty);
                double station = 0;
                double.TryParse(stationString, out station);
                double startStation = alignment.Stationing?.StartStation ?? 0;
                double stationStripped = GeometryHelper.ConvertMasterToMeter(station);
                // The station is converted, StartStation is subtracted and the stationing's own
                // DistanceAlong is added. A null Stationing counts as 0 for both.
                double distanceAlongCorrectedForStationEquations = stationStripped - startStation + (alignment.Stationing?.DistanceAlong ?? 0);
                return distanceAlongCorrectedForStationEquations;
            }
            // Reached only when the station lies below every range's start station.
            return distanceAlong;
        }

        /// <summary>
        /// Trims the text, drops "+", skips characters before the first digit and keeps digits plus
        /// the first '.'. It stops at a second '.' or at any other character after a digit. For
        /// example, "B 12+34.56" gives "1234.56", "12+34.5A" gives "1234.5", "1.2.3" gives "1.2"
        /// and "-5" gives "5". A null input throws.
        /// </summary>
        public static string StripStationAlphaChars(string stationString)
        {
            string stationStringTrimmed = stationString.Trim().Replace("+", "");
            char[] stationArray = stationStringTrimmed.ToArray();
            List<char> filteredChars = new List<char>();

            // A '.' does not set seenDigit, so ".5" keeps its leading point, and letters between
            // that point and the first digit are skipped.
            bool seenDigit = false;
            bool seenDecimal = false;

            foreach (char c in stationArray)
            {
                if (char.IsDigit(c) || c == '.')
                {
                    if (c == '.')
                    {
                        if (!seenDecimal)
                        {
                            seenDecimal = true;
                            filteredChars.Add(c);
                        }
                        else
                        {
                            // Another decimal point found, stop including characters.
                            break;
                        }
                    }
                    else
                    {
                        seenDigit = true;
                        filteredChars.Add(c);
                    }
                }
                else if (seenDigit)
                {
                    // Non-numeric character after seeing a digit, stop including characters.
                    break;
                }
            }
            stationStringTrimmed = new string(filteredChars.ToArray());
            return stationStringTrimmed;
        }

        /// <summary>
        /// With a null alignment both outputs are 0. Otherwise the station value comes from the
        /// point's distances, not from a formatted station string. It is (DistanceAlong +
        /// DistanceOnExtension) times the factor, plus DistanceOnExtension times the factor again
        /// when IsOnExtension is true. For example, 100 and 5 on an extension give 110 ×
        /// 3.280839895 ≈ 360.89.
        /// </summary>
        private static void GetStationOffsetValue(Alignment alignment, Bentley.RalmeNo.LinearGeometry.LinearPoint linearPoint, out double station, out double offset)
        {
            if (alignment != null)
            {
                string _station = GeometryHelper.GetStation(alignment, linearPoint);
                var _offset = (linearPoint.DistanceAlong + linearPoint.DistanceOnExtension) * 3.280839895;  // m to ft
                if (linearPoint.IsOnExtension)
                    _offset = _offset + (linearPoint.DistanceOnExtension * 3.280839895); // m to ft

                // A nonzero extension offset takes precedence over the normal offset.
                if (linearPoint.OffsetOnExtension != 0)
                    offset = linearPoint.OffsetOnExtension * 3.280839895;
                else
                    offset = linearPoint.Offset * 3.280839895;

                station = _offset;
            }
            else
            {
                station = 0;
                offset = 0;
            }
        }
        /// <summary>
        /// Returns null and creates nothing when the list is empty. An empty name becomes a default
        /// label built from the current culture's long date.
        /// </summary>
        public static BCOM.NamedGroupElement CreateNamedGroup(List<BCOM.Element> elementsToGroup, string groupName)
        {
            if (string.IsNullOrEmpty(groupName))
            {
                groupName = "Borehole group: " + DateTime.Now.ToLongDateString();
            }

            if (elementsToGroup.Count > 0)
            {
                int i = 1;
                BCOM.NamedGroupElement nge = Utilities.ComApp.ActiveModelReference.GetNamedGroup(groupName);
                // Suffixes accumulate: if "G" and "G-(1)" both exist, the next name tried is
                // "G-(1)-(2)", not "G-(2)".
                while (nge != null)
                {
                    groupName = groupName + "-(" + i.ToString() + ")";
                    i++;
                    nge = Utilities.ComApp.ActiveModelReference.GetNamedGroup(groupName);
                }

                BCOM.NamedGroupElement namedGroup = Utilities.ComApp.ActiveModelReference.AddNewNamedGroup(groupName, null);
                BCOM.NamedGroupElement grouped = Utilities.ComApp.ActiveModelReference.GetNamedGroup(groupName);

                foreach (var elem in elementsToGroup)
                {
                    namedGroup.AddMember(elem);
                }

                namedGroup.AllowSelectMembers = true; // make sure we can select members
                // The member list and the selection flag are written back to the group element
                // only after all members have been added.
                namedGroup.Rewrite();
                return namedGroup;
            }
            else
                return null;
        }
    }
}
