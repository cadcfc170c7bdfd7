// Stand-in for the host's dimension element (Bentley.DgnPlatformNET.Elements.DimensionElement): a dimension of a kind
// through its points (storage units), in the create data's dimension style and on its level (else the active level),
// with its height; a point may be associative (the root element's id and vertex are kept beside it). Not in a model until
// added.
using System.Globalization;
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class DimensionElement : DisplayableElement
    {
        protected internal DimensionElement(ElementData data) : base(data) { }

        public DimensionElement(DgnModel model, DimensionCreateData createData, DimensionType type)
            : base(new ElementData { Type = "Dimension", Level = HostRuntime.ActiveLevel })
        {
            Data.Values["dimtype"] = type.ToString();
            DimensionStyle style = createData.GetDimensionStyle();
            if (style != null)
                Data.Values["dimstyle"] = style.Name;
            LevelId levelId = createData.GetLevelId();
            foreach (LevelData level in model.Data.Design.Levels)
                if (level.Id == levelId.Value)
                    Data.Level = level.Name;
            TargetModel = model.Data;
        }

        /// <summary>The number of points.</summary>
        public int PointsCount => Data.Points.Count;

        /// <summary>Removes the point at that index (0 first).</summary>
        public StatusInt DeletePoint(int pointNo)
        {
            if (pointNo < 0 || pointNo >= Data.Points.Count)
                return StatusInt.Error;
            Data.Points.RemoveAt(pointNo);
            Data.Values.Remove("assoc" + pointNo.ToString(CultureInfo.InvariantCulture));
            return StatusInt.Success;
        }

        /// <summary>Inserts a point before that index (PointsCount appends); an associative point keeps its root element's
        /// id and vertex.</summary>
        public StatusInt InsertPoint(DPoint3d point, AssociativePoint assocPoint, DimensionStyle dimStyle, int pointNo)
        {
            if (pointNo < 0 || pointNo > Data.Points.Count)
                return StatusInt.Error;
            Data.Points.Insert(pointNo, point);
            string key = "assoc" + pointNo.ToString(CultureInfo.InvariantCulture);
            if (assocPoint != null && assocPoint.Root != null)
                Data.Values[key] = assocPoint.Root.ElementId.ToString(CultureInfo.InvariantCulture) + ";" + assocPoint.Vertex.ToString(CultureInfo.InvariantCulture);
            else
                Data.Values.Remove(key);
            return StatusInt.Success;
        }

        /// <summary>The dimension's height (storage units).</summary>
        public StatusInt SetHeight(double height)
        {
            Data.SetNumber("height", height);
            return StatusInt.Success;
        }

        /// <summary>Takes the style (the stand-in keeps its name).</summary>
        public StatusInt ApplyDimensionStyle(DimensionStyle dimStyle, bool retainOverrides)
        {
            if (dimStyle == null)
                return StatusInt.Error;
            Data.Values["dimstyle"] = dimStyle.Name;
            return StatusInt.Success;
        }
    }
}
