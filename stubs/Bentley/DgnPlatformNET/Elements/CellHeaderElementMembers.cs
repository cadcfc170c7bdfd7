// Stand-in for the host's cell members (216_Signals, 099_BraviLia): CellHeaderElement.CreateOrphanCellElement (a cell
// of the given elements, not yet in the model: its origin the model's origin, its range theirs), the cell's name, and
// Element.GetChildren (a cell's members where it stands; none for other elements). See Bentley.Host.CellChildren.
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public static class CellHeaderElementMembers
    {
        extension(CellHeaderElement)
        {
            public static CellHeaderElement CreateOrphanCellElement(DgnModel dgnModel, string cellName, IEnumerable<Element> children)
            {
                List<ElementData> members = children.Select(c => c.Data).ToList();
                ElementData data = new ElementData { Type = "Cell", Level = HostRuntime.ActiveLevel };
                data.Points.Add(new DPoint3d(0, 0, 0));
                data.Values["name"] = cellName ?? string.Empty;
                data.SetNumber("scale", 1);
                data.SetNumber("angle", 0);
                DPoint3d[] points = members.SelectMany(m => m.Points).ToArray();
                if (points.Length > 0)
                    data.Values["range"] = string.Join(",", new[] { points.Min(p => p.X), points.Min(p => p.Y), points.Max(p => p.X), points.Max(p => p.Y) }
                        .Select(v => v.ToString("R", CultureInfo.InvariantCulture)));
                CellChildren.Set(data, members);
                CellHeaderElement cell = new CellHeaderElement(data);
                cell.TargetModel = dgnModel.Data;
                return cell;
            }
        }

        extension(CellHeaderElement cell)
        {
            public string CellName
            {
                get { string name; return cell.Data.Values.TryGetValue("name", out name) ? name : string.Empty; }
            }
        }

        extension(Element element)
        {
            public IEnumerable<Element> GetChildren()
            {
                return CellChildren.Of(element.Data).Select(Element.FromData).ToList();
            }
        }
    }
}
