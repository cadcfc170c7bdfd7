// 099's half of 104's sign panel (linked): the placement point also as a DPoint3d, which the layout sets.
namespace SignsCommon
{
    public partial class SignPanel
    {
        public Bentley.GeometryNET.DPoint3d BlockPlacementPointNet { get; set; }
    }
}

// The AutoCAD namespaces the linked panel, post (104) and assembly (081) import; nothing of them is used here
// (the extents and point are the Bentley host's COM range and point, named in the project file).
namespace Autodesk.AutoCAD.ApplicationServices { }
namespace Autodesk.AutoCAD.DatabaseServices { }
namespace Autodesk.AutoCAD.EditorInput { }
namespace Autodesk.AutoCAD.Geometry { }
