/*
 * Holds the two element types and two curves chosen for a separation, as plain settable properties
 * with no logic.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Common.AECObjects;

namespace PavementMarkingToolsCore
{
    public class FDOTPMT
    {
        public mainuserform.ElementType firstelementtype { get; set; }
        public mainuserform.ElementType secondelementtype { get; set; }
        public Curve separation_firstline { get; set; }
        public Curve separation_secondline { get; set; }
    }
}
