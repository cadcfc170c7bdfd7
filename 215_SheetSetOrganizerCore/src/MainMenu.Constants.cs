/*
 * Fixed names for the MainMenu form: a release tag, two profile names, and the plot device and
 * paper media used for plotting.
 */
using Autodesk.AutoCAD.ApplicationServices;
using AutoCAD = Autodesk.AutoCAD.Interop;
using PELTELIN.CADD.Civil3D.Core;
using System.Windows.Forms;
using System.Xml.Serialization;
using Microsoft.Win32;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Application = System.Windows.Forms.Application;
using PELTELIN.CADD.Reports.Core;


namespace SheetSetOrganizerCore
{
    public partial class MainMenu : Form
    {
        /// <summary>
        /// Internal so other classes in the assembly can read these three names; the two plot
        /// values below are private to MainMenu.
        /// </summary>
        internal static readonly string ReleaseVersion = "PELTELIN2026.C3D";
        internal static readonly string Civil3DProfileName = "PELTELIN2026C3D";
        internal static readonly string AutoCADProfileName = "PELTELIN2026cad";
        private static readonly string PlotDeviceName = "FDOTPDF.pc3";
        private static readonly string MediaName = "ANSI_B_(11.00_x_17.00_Inches)";
    }
}
