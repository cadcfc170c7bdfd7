/*
 * Extends the table settings with AutoCAD text, line and template values read from the same
 * settings file. The base constructor runs first, reads the numeric sizing and stores the path in
 * Settings_Path. This constructor then loads that file again and copies attribute values from
 * three sections into string fields. The subset and wrapper reference fields start null and are
 * not set here.
 */
using System.Xml;

namespace TRNSport
{
    class AutoCADSettings :TableSettings
    {
        //information about drawing in AutoCAD
        #region AutoCAD Specific
        public string text_style = "";
        public string text_color = "";
        public string text_layer = "";

        public string line_weight = "";
        public string line_color = "";
        public string line_type = "";
        public string line_layer = "";

        public string template_name = "";

        //references for temporary use.
        public ACSMCOMPONENTS24Lib.AcSmSubset SelectedSubset = null;
        public TRNSport_AutoCAD.AutoCAD_TableDrawing.SSMWrapper ssm_wrapper = null;
        #endregion
        
        //initializing
        public AutoCADSettings(string settings_path) : base(settings_path)
        {
            XmlDocument doc = new XmlDocument();

            //load settings
            doc.Load(Settings_Path);

            //get text settings
            XmlNode nd = doc.SelectSingleNode("/TRNSport/TextSettings");

            // Each call stores the named child's value attribute as a string. Unlike the numeric
            // overloads, the string overload catches nothing, so a missing section leaves nd null
            // and the lookup throws out of the constructor.
            SetProperty(ref text_color, nd, "TextColor", "value");
            SetProperty(ref text_style, nd, "TextStyle", "value");
            SetProperty(ref text_layer, nd, "TextLayer", "value");
           
            //get line settings
            nd = doc.SelectSingleNode("/TRNSport/LineSettings");

            SetProperty(ref line_weight, nd, "LineWeight", "value");
            SetProperty(ref line_color, nd, "LineColor", "value");
            SetProperty(ref line_type, nd, "LineType", "value");
            SetProperty(ref line_layer, nd, "LineLayer", "value");

            //get auoCAD settings
            nd = doc.SelectSingleNode("/TRNSport/AutoCADSettings");

            SetProperty(ref template_name, nd, "TemplateLayout", "value");

        }
    }
}
