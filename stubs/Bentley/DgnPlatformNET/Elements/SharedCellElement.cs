// Stand-in for the host's shared cell element (Bentley.DgnPlatformNET.Elements.SharedCellElement): a placed cell of the
// attached cell library (Cells), marked shared, at an origin in storage units, scaled by the scale's X.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class SharedCellElement : DisplayableElement
    {
        protected internal SharedCellElement(ElementData data) : base(data) { }

        public SharedCellElement(DgnModel model, Element template, string cellName, DPoint3d origin, DMatrix3d rotation, DPoint3d scale)
            : base(Create(cellName, origin, scale))
        {
            TargetModel = model.Data;
        }

        private static ElementData Create(string cellName, DPoint3d origin, DPoint3d scale)
        {
            ModelData cell = Cells.Find(cellName);
            ElementData data = cell != null ? Cells.Create(cell, origin, scale.X, 0) : new ElementData { Type = "Cell", Level = HostRuntime.ActiveLevel };
            if (cell == null)
            {
                data.Points.Add(origin);
                data.Values["name"] = cellName;
                data.SetNumber("scale", scale.X);
            }
            data.Values["shared"] = "1";
            return data;
        }
    }
}
