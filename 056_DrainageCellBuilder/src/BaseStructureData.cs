/*
 * A mutable holder of names and sizes for a base structure, with no logic of its own; each
 * property stays null or zero until a caller sets it.
 */
namespace DrainageCellBuilder
{
    internal class BaseStructureData
    {
        public string BaseStructureName { get; set; }
        public string FinalCellNameBase { get; set; }
        public double StructureWidth { get; set; }
        public double StructureLength { get; set; }
        public double FrontThickness { get; set; }
        public double BackThickness { get; set; }
        public double LeftThickness { get; set; }
        public double RightThickness { get; set; }
        /// <summary>
        /// Nothing here checks that the grate opening fits within the structure width, length or
        /// wall thicknesses.
        /// </summary>
        public double GrateOpeningLength { get; set; }
        public double GrateOpeningWidth { get; set; }
        public double GrateOpeningDepth { get; set; }
        public string GrateCellName { get; set; }
    }
}
