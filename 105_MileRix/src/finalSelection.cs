/*
 * Holds four independent public string values in one mutable object, with no constructor, methods
 * or checks linking them.
 */
using Bentley.MicroStation.Controls.Views;
using Bentley.DgnPlatformNET;
using MicroStationControlsViews = Bentley.MicroStation.Controls.Views;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Structs;
using Bentley.DgnDisplayNET;
using System.Windows.Forms;
using System.Windows.Media;
using ustationForms = Bentley.MicroStation.WinForms;
using System.Drawing;
using System.Drawing.Drawing2D;
using ClosedXML.Excel;
using System.IO.Compression;
using Color = Bentley.DgnPlatformNET.ColorDef;
using Bentley.MicroStation.Elements;
using Bentley.MicroStation;


namespace MileRix
{ 
    /// <summary>
    /// Being internal, the class is visible only inside its own assembly.
    /// </summary>
    internal class finalSelection
    {
        /// <summary>
        /// Each field stays null until a caller assigns it, so readers must handle missing values.
        /// </summary>
        public string firstBox;
        public string secondBox;
        public string thirdBox;
        public string fourthBox;
    }
}
