/*
 * Turns borehole XML data into 3D solids in the active model and tags each solid with item type
 * values. PlaceBoreholes opens the shared placement form with DrawBoreholes as its action.
 * DrawBoreholes locates each borehole through Locate, fixes its top elevation, draws its strata
 * and water levels through PlaceCylinder and fills their items through ItemTypesHelper. Each drawn
 * element is also fetched as a COM element so the run can end by grouping them under one name.
 * Boreholes that are skipped are collected and passed to PlaceBoreInPlan.ShowDataErrorForm.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.SDK;
using PELTELIN.CADD.Common.Xml;
using static Bentley.DgnPlatformNET.DgnEC.CustomProperty;
using ItemType = Bentley.DgnPlatformNET.DgnEC.ItemType;

namespace ORDGeotechnicalTools
{
    /// <summary>
    /// Places boreholes into the active 3D model from imported borehole data: each stratum a cylinder (a cone of the bore
    /// diameter) from the stratum above it down to its depth below the borehole's elevation, with the "Lithography" item
    /// type; each water level the data records a thin disc at its depth, with the "WaterTable" item type. These are the
    /// items SectionLabeler reads back in the sections.
    /// </summary>
    class PlaceBoreInModel
    {
        /// <summary>
        /// This library holds both item types; GetOrCreateItemType finds it in the active file or a
        /// DgnLib, or creates it in the active file on first use.
        /// </summary>
        private const string LibraryName = "PELTELINGeotechData";

        /// <summary>
        /// Entry command: opens the placement form only when the active model is 3D; otherwise shows a warning.
        /// </summary>
        public static void PlaceBoreholes()
        {
            // Solids need a 3D model, so a 2D active model only gets the warning and no form is
            // shown.
            if (Session.Instance.GetActiveDgnModel().GetModelInfo().Is3d)
            {
                // The wait cursor covers the surface lookup in BuildSurfaceComboBox. Show is
                // modeless, so this method returns while the form stays open.
                Cursor.Current = Cursors.WaitCursor;
                FormPlaceBoreInPlan form = new FormPlaceBoreInPlan(DrawBoreholes);
                form.Text = "Place Boreholes in Model";
                Helper.BuildSurfaceComboBox(form.comboBoxSurface, form.radioButtonUseSurface);
                Cursor.Current = Cursors.Default;
                form.Show();
            }
            else
            {
                MessageBox.Show("Current model is a 2D model, please change to a 3D model and rerun command", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Locates each borehole by northing/easting, else by station/offset on its alignment; its top is the surface
        /// elevation there (when chosen and found) or the data's. Boreholes without a location or an elevation go to the
        /// error list instead of being drawn.
        /// </summary>
        internal static void DrawBoreholes(BoreholeApplicationData data)
        {
            DgnModel model = Session.Instance.GetActiveDgnModel();
            // This is the factor from master units to internal units; PlaceCylinder multiplies
            // every coordinate and radius by it.
            double uor = model.GetModelInfo().UorPerMaster;
            double radius = data.boreDiameter / 2;
            List<DataErrors> errors = new List<DataErrors>();
            List<Bentley.Interop.MicroStationDGN.Element> drawnElements = new List<Bentley.Interop.MicroStationDGN.Element>();
            // Both item types are fetched or created once per run, before the loop, and reused for
            // every element; all their properties are text.
            ItemType lithography = ItemTypesHelper.GetOrCreateItemType(LibraryName, "Lithography", Params("BoreholeID", "Stratum", "Top", "Bottom", "SoilDescription", "USCS", "AASHTO"));
            ItemType waterTable = ItemTypesHelper.GetOrCreateItemType(LibraryName, "WaterTable", Params("BoreholeID", "Type", "Date", "Elevation"));
            // Alignments are looked up by name and shared across the boreholes of this run. Each
            // name is searched in the model only once, including names that are not found.
            Dictionary<string, Alignment> alignments = new Dictionary<string, Alignment>();
            foreach (BoreHole borehole in data.boreHolesXMLData.BoreHoles)
            {
                NorthingEasting location = Locate(borehole, alignments);
                if (location == null)
                {
                    errors.Add(new DataErrors { Borehole = borehole.BoreholeId, Error = "Incomplete Location information" });
                    continue;
                }
                double elevation;
                // found records whether the XML gives an elevation; when parsing fails, elevation
                // is 0.
                bool found = double.TryParse(borehole.Location.Elevation, out elevation);
                // When a surface is chosen and picked, its elevation overrides the XML's. It is
                // sampled at easting and northing converted to meters with z 0, and the XML
                // elevation, also in meters, is passed as the third argument.
                if (data.UseSurfaceElevation && data.terrainSurface != null)
                {
                    bool onSurface = false;
                    DPoint3d point = new DPoint3d(GeometryHelper.ConvertMasterToMeter(location.easting), GeometryHelper.ConvertMasterToMeter(location.northing), 0);
                    double surfaceElevation = Helper.GetElevationOnSurfaceAtPoint(data.terrainSurface, point, GeometryHelper.ConvertMasterToMeter(elevation), ref onSurface);
                    // Only a point that falls on the surface changes the elevation, converted from
                    // meters back to master units. Off the surface, the XML value, if there is
                    // one, stays.
                    if (onSurface)
                    {
                        elevation = GeometryHelper.ConvertMeterToMaster(surfaceElevation);
                        found = true;
                    }
                }
                // This check comes after the surface lookup, so a borehole with no XML elevation
                // is still drawn when the surface covers it.
                if (!found)
                {
                    errors.Add(new DataErrors { Borehole = borehole.BoreholeId, Error = "No elevation provided" });
                    continue;
                }
                // top is the depth where the next stratum begins; the first stratum begins at the
                // borehole's top.
                double top = 0;
                // Strata with a NaN depth are dropped, and the rest are drawn shallowest first,
                // each from the previous depth down to its own. Example: with elevation 100,
                // depths 8 and 3 are taken as 3 then 8, giving cylinders from 100 to 97 and from
                // 97 to 92.
                foreach (Stratum stratum in borehole.Strata.Where(s => !double.IsNaN(s.Depth)).OrderBy(s => s.Depth))
                {
                    // Strata go on data.StrataLevel with color by level. Top and Bottom are
                    // written with the invariant culture, so they read the same under any locale.
                    ConeElement cone = PlaceCylinder(model, location, elevation - top, elevation - stratum.Depth, radius, uor, data.StrataLevel, (uint)SymbologyValue.ColorByLevel);
                    ItemTypesHelper.PopulateItemType(lithography, cone, Values(
                        "BoreholeID", borehole.BoreholeId, "Stratum", stratum.StratumId, "Top", (elevation - top).ToString(CultureInfo.InvariantCulture),
                        "Bottom", (elevation - stratum.Depth).ToString(CultureInfo.InvariantCulture), "SoilDescription", stratum.SoilDescription, "USCS", stratum.USCS, "AASHTO", stratum.AASHTO));
                    drawnElements.Add(ComElement(cone));
                    top = stratum.Depth;
                }
                // One row per water reading: the item's Type, the depth text, the date text, and
                // the color from settings as invariant text, which uint.Parse reads back below.
                string[,] waterLevels =
                {
                    { "ZeroHourWater", borehole.Description.ZeroHourWaterDepth, borehole.Description.ZeroHourWaterDate, Properties.Settings.Default.Color0.ToString(CultureInfo.InvariantCulture) },
                    { "TwentyFourHourWater", borehole.Description.TwentyFourWaterDepth, borehole.Description.TwentyFourWaterDate, Properties.Settings.Default.Color24.ToString(CultureInfo.InvariantCulture) },
                    { "SeasonalHiWater", borehole.Description.SeasonHiWaterDepth, borehole.Description.SeasonHiWaterDate, Properties.Settings.Default.ColorSH.ToString(CultureInfo.InvariantCulture) },
                };
                for (int i = 0; i < waterLevels.GetLength(0); i++)
                {
                    double depth;
                    // A reading whose depth doesn't parse is skipped without an error entry.
                    if (!double.TryParse(waterLevels[i, 1], out depth))
                    {
                        continue;
                    }
                    double waterElevation = elevation - depth;
                    // The disc has twice the bore's radius and is a fifth of that radius thick,
                    // hanging below the water elevation. Example: a bore diameter of 5 gives
                    // radius 2.5, so the disc has radius 5 and runs from the water elevation down
                    // 0.5.
                    ConeElement disc = PlaceCylinder(model, location, waterElevation, waterElevation - radius / 5, radius * 2, uor, Properties.Settings.Default.WaterTableLevelModel, uint.Parse(waterLevels[i, 3], CultureInfo.InvariantCulture));
                    ItemTypesHelper.PopulateItemType(waterTable, disc, Values("BoreholeID", borehole.BoreholeId, "Type", waterLevels[i, 0], "Date", waterLevels[i, 2], "Elevation", waterElevation.ToString(CultureInfo.InvariantCulture)));
                    drawnElements.Add(ComElement(disc));
                }
            }
            // The group covers every stratum and water element drawn in this run, across all
            // boreholes.
            if (data.groupElements)
            {
                Helper.CreateNamedGroup(drawnElements, data.groupName);
            }
            // The error list is handed over after drawing, whether or not it holds any entries.
            PlaceBoreInPlan.ShowDataErrorForm(errors);
        }

        /// <summary>The borehole's northing/easting (master units), else its station/offset on its alignment; null when neither is complete.</summary>
        private static NorthingEasting Locate(BoreHole borehole, Dictionary<string, Alignment> alignments)
        {
            double northing, easting;
            // Northing and easting are used only when both parse; if just one parses, the borehole
            // falls through to station/offset.
            if (double.TryParse(borehole.Location.Northing, out northing) && double.TryParse(borehole.Location.Easting, out easting))
            {
                return new NorthingEasting { northing = northing, easting = easting };
            }
            // With neither coordinates nor an alignment name, the borehole has no location, and
            // DrawBoreholes records it as an error.
            if (string.IsNullOrWhiteSpace(borehole.Alignment))
            {
                return null;
            }
            Alignment alignment;
            if (!alignments.TryGetValue(borehole.Alignment, out alignment))
            {
                // The first geometric model that has an alignment of this name supplies it. When
                // none has it, null is cached so the search isn't repeated.
                ConsensusConnection cc = new ConsensusConnection(Session.Instance.GetActiveDgnModel());
                alignment = cc.GetAllGeometricModels().Select(gm => gm.GetAlignmentByName(borehole.Alignment)).FirstOrDefault(a => a != null);
                alignments[borehole.Alignment] = alignment;
            }
            // The station/offset conversion is done by PlaceBoreInPlan; a missing alignment gives
            // null.
            return alignment == null ? null : PlaceBoreInPlan.GetNorthingEastingFromStationOffset(borehole, alignment);
        }

        /// <summary>A vertical cylinder at the location between the two elevations (master units) on the level, added to the model.</summary>
        private static ConeElement PlaceCylinder(DgnModel model, NorthingEasting location, double topElevation, double bottomElevation, double radius, double uor, string levelName, uint color)
        {
            // Coordinates arrive in master units and are scaled to internal units, with x as
            // easting and y as northing. Example: with 1000 units per master, an easting of 12.5
            // becomes 12500.
            DPoint3d topCenter = new DPoint3d(location.easting * uor, location.northing * uor, topElevation * uor);
            DPoint3d bottomCenter = new DPoint3d(location.easting * uor, location.northing * uor, bottomElevation * uor);
            // Equal top and bottom radii make the cone a cylinder whose axis runs between the two
            // centers.
            ConeElement cone = new ConeElement(model, null, radius * uor, radius * uor, topCenter, bottomCenter, DMatrix3d.Identity, true);
            Helper.SetElementProperties(cone, levelName, color, SymbologyValue.WeightByLevel, "ByLevel");
            // The element is added to the model before it is returned; ComElement later looks it
            // up by the id it has there.
            cone.AddToModel();
            return cone;
        }

        private static Bentley.Interop.MicroStationDGN.Element ComElement(Element element)
        {
            // Looks up the same element through the COM API by id in the active model reference,
            // since Helper.CreateNamedGroup takes elements in that form.
            long id = element.ElementId;
            return (Bentley.Interop.MicroStationDGN.Element)Utilities.ComApp.ActiveModelReference.GetElementByID(ref id);
        }

        /// <summary>Text properties of these names.</summary>
        private static List<ItemTypeParams> Params(params string[] names)
        {
            return names.Select(n => new ItemTypeParams { propertyName = n, typeKind = TypeKind.String }).ToList();
        }

        /// <summary>Property values from name, value pairs.</summary>
        private static List<ItemTypeParams> Values(params string[] namesAndValues)
        {
            List<ItemTypeParams> result = new List<ItemTypeParams>();
            // Walks the arguments two at a time; a last name without a value is dropped. Example:
            // ("A", "1", "B") gives only A = 1.
            for (int i = 0; i + 1 < namesAndValues.Length; i += 2)
            {
                result.Add(new ItemTypeParams { propertyName = namesAndValues[i], typeKind = TypeKind.String, value = namesAndValues[i + 1] });
            }
            return result;
        }
    }
}
