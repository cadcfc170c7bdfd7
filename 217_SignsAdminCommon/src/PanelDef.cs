/*
 * Two plain data holders with public settable properties and no behaviour. PanelDef describes a
 * panel entry with its class, library, block, description and list of sizes. PostDef describes a
 * post entry with its pay item, mounting and installation, plus integer area and width bounds,
 * each paired with a string type.
 */
using System.Windows;
using System.Collections.Generic;


namespace SignsAdminCommon
{
    public class PanelDef
    {
        public string ClassName { get; set; }
        public string ClassLibrary { get; set; }
        public string PanelName { get; set; }
        public string PanelNameDesc { get; set; }
        public string PanelBlock { get; set; }
        public string PanelDesc { get; set; }
        public string App { get; set; }
        /// <summary>
        /// The constructor does not initialize this, so Sizes stays null until a caller assigns a
        /// list.
        /// </summary>
        public List<string> Sizes { get; set; }

        public PanelDef()
        {
        }
    }

    public class PostDef
    {
        public string PayItem { get; set; }
        public string PayName { get; set; }
        public string Option { get; set; }
        public string BlockName { get; set; }
        public string SignType { get; set; }
        public string State { get; set; }
        public string Mounting { get; set; }
        public string Installation { get; set; }

        /// <summary>
        /// The bounds are plain integers, and nothing checks that a minimum is below its maximum.
        /// </summary>
        public int AreaMin { get; set; }
        public int AreaMax { get; set; }

        public int WidthMin { get; set; }
        public int WidthMax { get; set; }

        public string AreaMinType { get; set; }
        public string AreaMaxType { get; set; }

        public string WidthMinType { get; set; }
        public string WidthMaxType { get; set; }

        public string LengthCode { get; set; }
        public string AreaCode { get; set; }
    }
}
