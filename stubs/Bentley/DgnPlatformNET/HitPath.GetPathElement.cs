// Stand-in for the host's HitPath.GetPathElement (099_BraviLia walks a located path for a sign panel): the element at
// that place on the path; the stand-in's paths hold the one located element (place 0), other places give null.
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.DgnPlatformNET
{
    public static class HitPathGetPathElement
    {
        extension(HitPath path)
        {
            public Element GetPathElement(int index) { return index == 0 ? path.GetHeadElement() : null; }
        }
    }
}
