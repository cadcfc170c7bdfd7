// Stand-in for the host's Element.IsValid (099_BraviLia checks a post found by id): the element stands in a model of
// the design file (a deleted or never-added element is not valid).
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public static class ElementIsValid
    {
        extension(Element element)
        {
            public bool IsValid { get { return element.Data != null && element.Data.Model != null && element.Data.Model.Elements.Contains(element.Data); } }
        }
    }
}
