// Stand-in for the members of a cell (216_Signals, 099_BraviLia read a cell's children): a cell made from elements
// (CellHeaderElement.CreateOrphanCellElement) keeps them here, at its origin; a cell placed from the attached library has
// the library cell's elements. Either is given placed: scaled, turned by the cell's angle and moved to its origin.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using Bentley.GeometryNET;

namespace Bentley.Host
{
    public static class CellChildren
    {
        private static readonly ConditionalWeakTable<ElementData, List<ElementData>> own = new ConditionalWeakTable<ElementData, List<ElementData>>();

        /// <summary>Keeps the elements as the cell's members (their points relative to the cell's origin).</summary>
        public static void Set(ElementData cell, IEnumerable<ElementData> children)
        {
            own.Remove(cell);
            own.Add(cell, children.ToList());
        }

        /// <summary>The cell's members where the cell stands (copies; none for an element that is no cell).</summary>
        public static List<ElementData> Of(ElementData cell)
        {
            List<ElementData> children;
            if (!own.TryGetValue(cell, out children))
                children = LibraryCell(cell);
            if (children.Count == 0 || cell.Points.Count == 0)
                return new List<ElementData>();
            DPoint3d origin = cell.Points[0];
            double scale = cell.Values.ContainsKey("scale") ? cell.Number("scale") : 1;
            double angle = cell.Number("angle") * Math.PI / 180;
            return children.Select(child =>
            {
                ElementData copy = new ElementData { Id = child.Id, Type = child.Type, Level = child.Level, Model = cell.Model };
                foreach (KeyValuePair<string, string> value in child.Values)
                    copy.Values[value.Key] = value.Value;
                foreach (DPoint3d p in child.Points)
                    copy.Points.Add(new DPoint3d(origin.X + scale * (p.X * Math.Cos(angle) - p.Y * Math.Sin(angle)),
                        origin.Y + scale * (p.X * Math.Sin(angle) + p.Y * Math.Cos(angle)), origin.Z + scale * p.Z));
                return copy;
            }).ToList();
        }

        private static List<ElementData> LibraryCell(ElementData cell)
        {
            string name;
            string library = ActiveSettings.CellLibrary;
            if (cell.Type != "Cell" || !cell.Values.TryGetValue("name", out name) || string.IsNullOrEmpty(library) || !File.Exists(library))
                return new List<ElementData>();
            ModelData model = DesignFileFormat.Load(library).FindModel(name);
            return model == null ? new List<ElementData>() : model.Elements.ToList();
        }
    }
}
