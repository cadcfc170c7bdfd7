/*
 * Loads MicroStation drawing settings for text, lines and cells from an XML file. Each section's
 * values are written into the public fields below through the inherited SetProperty helper, so the
 * initializers here are only the starting values.
 */
using System.Xml;
using Bentley.Interop.MicroStationDGN;

namespace TRNSport_Microstation {
    class MicrostationSettings : TRNSport.TableSettings {
        /// <summary>
        /// Has no initializer, so it is 0 until SetProperty assigns it.
        /// </summary>
        public int text_color;
        public string cell_library = "";
        public string cell_name = "";
        public int line_weight = 2;
        public string line_style = "";
        public int line_color = 4;
        public string line_level = "";
        public double text_height = 2.0;
        public double text_width = 2.0;
        public string text_font = "font48";
        public string text_level = "TextLabel";
        public double text_line_spacing = 1.0;

        public MicrostationSettings(string settings_path)
            : base(settings_path) {
            XmlDocument doc = new XmlDocument();
            // Settings_Path comes from the base class, whose constructor runs before this body.
            doc.Load(Settings_Path);

            //Setttings for text
            XmlNode node = doc.SelectSingleNode("/TRNSport/TextSettings");

            // Each call passes the section node, the child element name and the attribute "value",
            // and writes into the field by ref.
            SetProperty(ref text_height, node, "TextHeight", "value");
            SetProperty(ref text_width, node, "TextWidth", "value");
            SetProperty(ref text_color, node, "TextColor", "value");
            SetProperty(ref text_font, node, "TextFont", "value");
            SetProperty(ref text_level, node, "TextLevel", "value");
            SetProperty(ref text_line_spacing, node, "TextLineSpace", "value");

            //Setting for line
            node = doc.SelectSingleNode("/TRNSport/LineSettings");

            // node was reassigned, so these reads come from LineSettings, not TextSettings.
            SetProperty(ref line_weight, node, "LineWeight", "value");
            SetProperty(ref line_style, node, "LineStyle", "value");
            SetProperty(ref line_color, node, "LineColor", "value");
            SetProperty(ref line_level, node, "LineLevel", "value");

            //Setting for cell
            node = doc.SelectSingleNode("/TRNSport/CellSettings");

            // Both cell fields start empty and are read from CellSettings.
            SetProperty(ref cell_library, node, "CellLibrary", "value");
            SetProperty(ref cell_name, node, "CellName", "value");
        }


    }
}
