// Stand-in for the host's COM property reader (Bentley.Interop.MicroStationDGN.PropertyHandler). For a design file it
// knows the access strings FileSize (bytes on disk), DesignRevisionCount, OriginalFileFormat, Levels, LevelsUsed and
// Models (counts), all read from the stand-in's DesignData.
using System.IO;
using System.Linq;

namespace Bentley.Interop.MicroStationDGN
{
    public class PropertyHandler
    {
        private readonly object target;
        private object selected;

        internal PropertyHandler(object target)
        {
            this.target = target;
        }

        public bool SelectByAccessString(string AccessString)
        {
            selected = null;
            DesignFile file = target as DesignFile;
            if (file == null)
                return false;
            switch (AccessString)
            {
                case "FileSize":
                    if (file.Data.Path == null || !File.Exists(file.Data.Path)) return false;
                    selected = new FileInfo(file.Data.Path).Length;
                    break;
                case "DesignRevisionCount":
                    selected = file.Data.RevisionCount;
                    break;
                case "OriginalFileFormat":
                    selected = DesignFile.FormatOf(file.Data.OriginalFormat);
                    break;
                case "Levels":
                    selected = file.Data.Levels.Count;
                    break;
                case "LevelsUsed":
                    selected = file.Data.UsedLevels().Count();
                    break;
                case "Models":
                    selected = file.Data.Models.Count;
                    break;
                default:
                    return false;
            }
            return true;
        }

        public object GetValue()
        {
            return selected;
        }
    }
}
