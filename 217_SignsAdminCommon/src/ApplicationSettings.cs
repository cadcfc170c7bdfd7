using System.Collections.Generic;
using System.Linq;

namespace SignsAdminCommon
{
    /// <summary>
    /// The panel and post definitions the sign model looks its panels and posts up in, and the panel classes whose
    /// blocks come from the guide-sign file. The caller fills the lists.
    /// </summary>
    public class ApplicationSettings
    {
        public List<PanelDef> panelDefs { get; set; } = new List<PanelDef>();
        public List<PostDef> postDefs { get; set; } = new List<PostDef>();
        public List<string> guideSignClasses { get; set; } = new List<string>();

        /// <summary>Whether the panel class reads its blocks from the user's guide-sign file.</summary>
        public bool UseGuideSign(string className)
        {
            return guideSignClasses.Any(c => c == className);
        }
    }
}
