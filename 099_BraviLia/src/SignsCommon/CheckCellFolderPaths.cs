// 099's post cell list (namespace SignsCommon; the AutoCAD plug-in's CheckCellFolderPaths reads the other host's block
// library): the post cells Peltelin.Signs.xml names, the block names of its post definitions, each once, in file order.
using System.Collections.Generic;
using System.Linq;

namespace SignsCommon
{
    public class CheckCellFolderPaths
    {
        public static List<string> GetPostCellNamesFromXml() =>
            new PeltelinSignsXmlPosts().GetPostDefs()?.Select(d => d.BlockName).Where(n => !string.IsNullOrEmpty(n)).Distinct().ToList()
            ?? new List<string>();
    }
}
