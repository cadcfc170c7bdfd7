// Stand-in for a model of a design file in memory: its name, units (UORs per master unit) and elements.
using System.Collections.Generic;

namespace Bentley.Host
{
    public sealed class ModelData
    {
        public string Name { get; set; }
        /// <summary>The model's description (a cell library's models are its cells, described here).</summary>
        public string Description { get; set; } = string.Empty;
        /// <summary>Element coordinates are stored in UORs; this many make one master unit.</summary>
        /// <summary>Normal, Sheet or Drawing.</summary>
        public string Type { get; set; } = "Normal";
        public bool Is3D { get; set; }
        public bool CanBePlacedAsCell { get; set; } = true;
        /// <summary>The kind of cell the model is placed as (Graphic, Point, Menu).</summary>
        public string CellType { get; set; } = "Graphic";
        public double UorPerMaster { get; set; } = 10000;
        /// <summary>The factor annotation (text, cells) is enlarged by in this model.</summary>
        public double AnnotationScale { get; set; } = 1;
        /// <summary>A sheet model's sheet name (null: none set).</summary>
        public string SheetName { get; set; }
        /// <summary>A sheet model's sheet number (its place in the sheet order), its paper form's name and its size in UORs.</summary>
        public uint SheetNumber { get; set; }
        public string SheetFormName { get; set; } = string.Empty;
        public double SheetWidth { get; set; }
        public double SheetHeight { get; set; }
        public DesignData Design { get; set; }
        public List<ElementData> Elements { get; } = new List<ElementData>();

        public ElementData Add(ElementData element)
        {
            element.Id = Design.NextElementId++;
            element.Model = this;
            Elements.Add(element);
            return element;
        }
    }
}
