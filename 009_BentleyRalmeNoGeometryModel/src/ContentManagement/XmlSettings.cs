using System.IO;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    /// <summary>
    /// Seeding of a preferences file: a file not yet written is first copied from the seed the configuration variable
    /// names (a seed file, or a folder holding a seed of the same file name).
    /// </summary>
    internal static class XmlSettings
    {
        internal static void CheckForSettingsSeed(string path, string seedVariable)
        {
            if (File.Exists(path) || !ConfigurationManager.IsVariableDefined(seedVariable))
                return;

            string seed = ConfigurationManager.GetVariable(seedVariable);
            if (Directory.Exists(seed))
                seed = Path.Combine(seed, Path.GetFileName(path));
            if (!File.Exists(seed))
                return;

            string folder = Path.GetDirectoryName(path);
            if (!string.IsNullOrEmpty(folder))
                Directory.CreateDirectory(folder);
            File.Copy(seed, path);
        }
    }
}
