// Stand-in for the civil engine's ElementTemplateParamsHelper (namespace Bentley.RalmeNo.Dgn), which no part declares: it
// copies a library element template's parameters onto the design file's template of the same path, natively. The host
// stand-in's templates carry no parameters that can be copied (a template's level is fixed when the template is made), so
// the copy is the identity here; the arguments are still checked as the native helper checks them.
using System;
using Bentley.DgnPlatformNET.XDataTree;

namespace Bentley.RalmeNo.Dgn
{
    public static class ElementTemplateParamsHelper
    {
        public static void Syncronize(XDataTreeNode target, XDataTreeNode source)
        {
            if (target == null)
                throw new ArgumentNullException(nameof(target));
            if (source == null)
                throw new ArgumentNullException(nameof(source));
        }
    }
}
