// Stand-in for the host's cone element (Bentley.DgnPlatformNET.Elements.ConeElement), for 194_ORDGeotechnicalTools: an
// element of kind "Cone" whose points are its top and bottom centres (UORs), its radii kept in its values
// ("TopRadius", "BottomRadius"); its range is the box of its two centres.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class ConeElement : DisplayableElement
    {
        protected internal ConeElement(ElementData data) : base(data) { }

        public ConeElement(DgnModel dgnModel, Element templateElement, double topRadius, double bottomRadius, DPoint3d topCenter, DPoint3d bottomCenter, DMatrix3d rotation, bool isCapped)
            : base(new ElementData { Type = "Cone", Level = templateElement == null ? HostRuntime.ActiveLevel : templateElement.Data.Level })
        {
            Data.Points.Add(topCenter);
            Data.Points.Add(bottomCenter);
            Data.SetNumber("TopRadius", topRadius);
            Data.SetNumber("BottomRadius", bottomRadius);
            TargetModel = dgnModel.Data;
        }

        public DPoint3d TopCenter
        {
            get { return Data.Points[0]; }
        }

        public DPoint3d BottomCenter
        {
            get { return Data.Points[1]; }
        }
    }
}
