// Stand-in for Autodesk.Civil.DatabaseServices.SectionViewGroupCollection: the section view groups of a sample
// line group.
using System.Collections.Generic;

namespace Autodesk.Civil.DatabaseServices
{
    public class SectionViewGroupCollection : List<SectionViewGroup>
    {
    }
}
