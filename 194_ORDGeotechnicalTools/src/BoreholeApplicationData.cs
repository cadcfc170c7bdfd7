/*
 * Bundles the inputs for one borehole placement run in a single mutable object. It holds the XML
 * file name and parsed borehole data, the scale, alignment and terrain surface, and the cell,
 * level and text style names. It also holds the coordinate-mode flags, bore size, grouping choice
 * and a list for collected data errors.
 */
using Bentley.RalmeNo.GeometryModel.SDK;
using PELTELIN.CADD.Common.Xml;
using System.Collections.Generic;

namespace ORDGeotechnicalTools
{
    public class BoreholeApplicationData
    {
        public string xmlFilename { get; set; }
        public Scale scale { get; set; }
        public Alignment alignment { get; set; }
        public TerrainSurface terrainSurface { get; set; }
        public BoreHolesXMLData boreHolesXMLData { get; set; }
        /// <summary>
        /// These names are copied from the application's saved settings when each instance is
        /// created, so later settings changes do not reach an existing instance.
        /// </summary>
        public string cellLibrary = Properties.Settings.Default.CellLibrary;
        public string SPTBoreCell = Properties.Settings.Default.SPTBoreCell;
        public string CPTBoreCell = Properties.Settings.Default.CPTBoreCell;
        public string CoreBoreCell = Properties.Settings.Default.CoreBoreCell;
        public string AugerBoreCell = Properties.Settings.Default.AugerBoreCell;
        public string StrataLevel = Properties.Settings.Default.StrataLevel;
        public string CellLevel = Properties.Settings.Default.CellLevelPlan;
        public string TextLevelName = Properties.Settings.Default.TextLevelName;
        public string TextStyleName = Properties.Settings.Default.TextStyle;
        public bool northingEastingChecked = false;
        public bool stationOffsetChecked = false;
        public bool latitudeLongitudeChecked = false;
        public double boreDiameter = 5;
        public double cellScale = 1;
        public List<DataErrors> dataErrors = new List<DataErrors>();
        public bool groupElements = false;
        public string groupName = string.Empty;

        public bool UseSurfaceElevation = true;
    }
}
