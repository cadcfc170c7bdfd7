// Plumbing of the Autodesk host stand-in (no host API): the plot devices the host knows. "None" and the devices
// the host ships ("DWG To PDF.pc3", "DWFx ePlot (XPS Compatible).pc3") always exist; a configured device is a
// .pc3 file in the plotters folder (the environment variable ACAD_PLOTTERS, else
// <ApplicationData>/Autodesk/Plotters). Media are the ANSI and ARCH sheet sizes.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace AutodeskHost
{
    public static class Plotters
    {
        private static readonly string[] BuiltIn = { "None", "DWG To PDF.pc3", "DWFx ePlot (XPS Compatible).pc3" };

        public static readonly string[] MediaNames =
        {
            "ANSI_A_(8.50_x_11.00_Inches)", "ANSI_B_(11.00_x_17.00_Inches)", "ANSI_C_(17.00_x_22.00_Inches)",
            "ANSI_D_(22.00_x_34.00_Inches)", "ARCH_D_(24.00_x_36.00_Inches)",
        };

        public static string Folder =>
            Environment.GetEnvironmentVariable("ACAD_PLOTTERS")
            ?? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Autodesk", "Plotters");

        public static IEnumerable<string> DeviceNames()
        {
            var found = Directory.Exists(Folder) ? Directory.GetFiles(Folder, "*.pc3").Select(Path.GetFileName) : Enumerable.Empty<string>();
            return BuiltIn.Concat(found.Where(f => !BuiltIn.Contains(f, StringComparer.OrdinalIgnoreCase)));
        }

        public static bool Exists(string device) => DeviceNames().Contains(device, StringComparer.OrdinalIgnoreCase);

        /// <summary>The extension of the file a device plots to.</summary>
        public static string FileExtension(string device) =>
            device != null && device.IndexOf("DWFx", StringComparison.OrdinalIgnoreCase) >= 0 ? ".dwfx" : ".pdf";
    }
}
