// Stand-in for Autodesk.Civil.DatabaseServices.Styles.LabelStyleCollection: the ids of a kind of label style.
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public sealed class LabelStyleCollection : List<ObjectId>
    {
    }
}
