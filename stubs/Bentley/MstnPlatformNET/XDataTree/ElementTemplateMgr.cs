// Stand-in for the host's element template manager (Bentley.MstnPlatformNET.XDataTree.ElementTemplateMgr): the
// templates the host key-in "template create <path> <level>" made, found by path; applying one moves the element to
// its level.
using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.XDataTree;

namespace Bentley.MstnPlatformNET.XDataTree
{
    public static class ElementTemplateMgr
    {
        internal static readonly Dictionary<string, XDataTreeNode> Templates = new Dictionary<string, XDataTreeNode>(StringComparer.OrdinalIgnoreCase);

        public static XDataTreeNode FindTemplateByPath(string path)
        {
            XDataTreeNode node;
            return path != null && Templates.TryGetValue(path, out node) ? node : null;
        }

        /// <summary>Returns true when the element's properties changed.</summary>
        public static bool ApplyTemplateDefaultsToElement(ref Element element, XDataTreeNode template, bool addTemplateReference)
        {
            bool changed = !string.Equals(element.Data.Level, template.Level, StringComparison.OrdinalIgnoreCase);
            element.Data.Level = template.Level;
            if (addTemplateReference)
                element.Data.Values["template"] = template.Path;
            return changed || addTemplateReference;
        }
    }
}
