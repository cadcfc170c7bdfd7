/*
 * Registers an AutoCAD command that builds a dockable palette set, puts a UC_CSRMain control in it
 * and shows it. GetProductVersion reads the version string that the control shows in its status
 * bar.
 */
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Windows;

namespace CoordinateSystemReporter
{
    public class Commands
    {
        /// <summary>
        /// Each run of the command assigns a new palette set and a new control to these fields.
        /// </summary>
        private PaletteSet ps;
        private UC_CSRMain ucCSR;

        [CommandMethod("CoordinateSystemReporter", CommandFlags.Modal)]
        public void CSR_MAIN()
        {
            GetProductVersion();
            string paletteSetTitle = string.Format("Coordinate System Reporter", []);
            // The fixed GUID gives this palette set the same identity on every run of the command.
            ps = new PaletteSet(paletteSetTitle, "CoordinateSystemReporter", new Guid("{572C496A-1793-4229-A52D-D14ECB36E52D}"));
            ps.Style = PaletteSetStyles.ShowPropertiesMenu | PaletteSetStyles.ShowAutoHideButton | PaletteSetStyles.ShowCloseButton;
            ps.Icon = Properties.Resources.CoordinateReport;
            ps.Size = new Size(400, 550);
            ucCSR = new UC_CSRMain();
            ps.Add("CSR", ucCSR);
            ps.Visible = true;
        }

        /// <summary>
        /// Reads the Win32 file version resource of the assembly file on disk, so it follows the
        /// file version and not the assembly identity version.
        /// </summary>
        public static string GetProductVersion()
        {
            return FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;
        }
    }
}
