/*
 * Holds one panel definition. SignPanel.PanelName finds one by App, ClassName and PanelName and
 * copies its PanelBlock, ClassLibrary and PanelDesc.
 */
using System.Collections.Generic;

namespace SignsCommon
{
    public class PanelDef
    {
        public string ClassName { get; set; }
        public string ClassLibrary { get; set; }
        public string PanelName { get; set; }
        public string PanelBlock { get; set; }
        public string PanelDesc { get; set; }
        public string App { get; set; }
        public List<string> Sizes { get; set; }

        public PanelDef()
        {

        }
    }
}
