// Stand-in host key-in for element templates: "template create <path> <level>" defines a template whose elements take
// that level.
using Bentley.DgnPlatformNET.XDataTree;
using Bentley.MstnPlatformNET.XDataTree;

namespace Bentley.Host.Keyins
{
    internal static class ElementTemplateKeyins
    {
        [HostKeyin("template create")]
        private static void CreateTemplate(string unparsed)
        {
            string text = (unparsed ?? string.Empty).Trim();
            int split = text.LastIndexOf(' ');
            if (split < 0) { HostRuntime.Print("Usage: template create <path> <level>"); return; }
            string path = FileKeyins.Unquote(text.Substring(0, split).Trim());
            ElementTemplateMgr.Templates[path] = new XDataTreeNode(path, text.Substring(split + 1));
            HostRuntime.Print("Template created: " + path);
        }
    }
}
