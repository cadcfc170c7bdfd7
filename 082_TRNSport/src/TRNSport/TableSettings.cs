using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using BRIVABEX.Helpers;

namespace TRNSport
{
    /// <summary>
    /// Base class for containing settings used for drawing tables
    /// </summary>
    class TableSettings
    {
        //the settings that can be changed by the user
        #region Table Settings
        public double table_width = 1500;
        public double table_height = 1500;
        public double start_x = 0;
        public double start_y = 0;
        public double width_between = 200;
        public double height_between = 200;
        public double sheet_offset_x = -5.0;
        public double sheet_offset_y = -275;
        public double horizontal_buffer = 0;
        public double vertical_buffer = 0;
        public double table_gap_x = 0.25;
        #endregion

        #region Cell Settings
        public double spec_type = 0, ialt = 0, eiitem = 0, idescr = 0, iunits = 0, qtypart = 0, qtysum = 0, header_height = 0; 
        #endregion

        #region Header Settings
        public double date = 0, title = 0, lead_project = 0, projects = 0, man_dist = 0, county_section = 0, county = 0, section_title = 0;
        #endregion

        /// <summary>
        /// Gets the full path for where settings are saved
        /// </summary>
        internal string Settings_Path = "";
        public List<string> CountyList = null;

        /// <summary>
        /// The constructor initializes the settings
        /// </summary>
        /// <param name="settings_path">Where the settings file is located</param>
        public TableSettings(string settings_path)
        {
            Settings_Path = settings_path;
            CountyList = new List<string>();

            // With no file, every field keeps its default and CountyList stays empty.
            if (!File.Exists(settings_path))
                return;

            XmlDocument doc = new XmlDocument();

            doc.Load(Settings_Path);

            //get table settings
            XmlNode nd = doc.SelectSingleNode("TRNSport/TableSettings");

            SetProperty(ref table_width, nd, "TableWidth","value");
            SetProperty(ref table_height, nd, "TableHeight","value");

            SetProperty(ref width_between, nd, "WidthBetweenTables","value");
            SetProperty(ref height_between, nd, "HeightBetweenTables","value");

            SetProperty(ref sheet_offset_x, nd, "SheetOffsetX", "value");
            SetProperty(ref sheet_offset_y, nd, "SheetOffsetY", "value");

            SetProperty(ref start_x, nd, "StartLocationX","value");
            SetProperty(ref start_y, nd, "StartLocationY","value");

            SetProperty(ref table_gap_x, nd, "TableGapX", "value");

            //get cell settings
            nd = doc.SelectSingleNode("TRNSport/ColumnSizing");

            SetProperty(ref spec_type, nd, "SPECTYPE", "width");
            SetProperty(ref ialt, nd, "IALT", "width");
            SetProperty(ref eiitem, nd, "EIITEM", "width");
            SetProperty(ref idescr, nd, "IDESCR", "width");
            SetProperty(ref iunits, nd, "IUNITS", "width");
            SetProperty(ref qtypart, nd, "QTYPART", "width");
            SetProperty(ref qtysum, nd, "QTYSUM", "width");

            SetProperty(ref header_height, nd, "ColumnHeight", "height");

            //get header settings
            nd = doc.SelectSingleNode("TRNSport/HeaderSizing");

            SetProperty(ref date, nd, "Date", "width");
            SetProperty(ref title, nd, "Title", "width");
            SetProperty(ref lead_project, nd, "LeadProject", "width");
            SetProperty(ref projects, nd, "Projects", "width");
            SetProperty(ref man_dist, nd, "ManDist", "width");
            SetProperty(ref county_section, nd, "CountySection", "width");
            SetProperty(ref county, nd, "County", "width");
            SetProperty(ref section_title, nd, "SectionTitle", "width");

            
            nd = doc.SelectSingleNode("TRNSport/TextSettings");

            SetProperty(ref horizontal_buffer, nd, "TextHorizontalBufferSpace", "value");
            SetProperty(ref vertical_buffer, nd, "TextVerticalBufferSpace", "value");

            string counties = BRIVABEX.Helpers.XmlHelper.GetInnerText(doc, "/TRNSport/CountyList");
            // A comma-separated list; each entry is upper-cased and trimmed so comparisons ignore
            // case and spaces.
            string[] counties_split = counties.Split(',');


            foreach (string c in counties_split)
            {
                string c_also = c.ToUpper().Trim();
                CountyList.Add(c_also);
            }
        }

        /// <summary>
        /// Gets the node value and applies it to a property to be drawn
        /// </summary>
        /// <param name="property"></param>
        /// <param name="parent_node"></param>
        /// <param name="child_node"></param>
        /// <param name="att_name"></param>
        protected void SetProperty(ref string property, XmlNode parent_node, string child_node, string att_name)
        {
            property = GetNodeValue(parent_node,child_node,att_name);

        }

        /// <summary>
        /// Gets the node value and applies it to a property to be drawn
        /// </summary>
        /// <param name="property"></param>
        /// <param name="parent_node"></param>
        /// <param name="child_node"></param>
        /// <param name="att_name"></param>
        protected void SetProperty(ref double property, XmlNode parent_node, string child_node, string att_name)
        {
            // Errors from a missing node or text that can't be converted are swallowed, so the
            // field keeps its default.
            try
            {
                property = Convert.ToDouble(GetNodeValue(parent_node, child_node, att_name));
            }
            catch
            { }
        }

        /// <summary>
        /// Gets the node value and applies it to a property to be drawn
        /// </summary>
        /// <param name="property"></param>
        /// <param name="parent_node"></param>
        /// <param name="child_node"></param>
        /// <param name="att_name"></param>
        protected void SetProperty(ref int property, XmlNode parent_node, string child_node, string att_name)
        {
            try
            {
                string value = GetNodeValue(parent_node, child_node, att_name);
                property = Convert.ToInt32(value);
            }
            catch
            { }
        }

        /// <summary>
        /// Gets a node using SelectSingleNode and returns its attribute value
        /// </summary>
        /// <param name="parent_node"></param>
        /// <param name="child_node"></param>
        /// <param name="att_name"></param>
        /// <returns></returns>
        protected string GetNodeValue(XmlNode parent_node, string child_node, string att_name)
        {
            // Unlike the double and int overloads, the string overload below this has no try, so
            // errors reach the caller.
            var nd = parent_node.SelectSingleNode(child_node);
            return XmlHelper.GetAttributeValue(nd, att_name);
        }



    }
}
