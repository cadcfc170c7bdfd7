// Stand-in for Autodesk.Civil.DatabaseServices.Point: a point a subassembly adds to its cross section, at an
// offset and elevation from the subassembly's origin, with its codes.
namespace Autodesk.Civil.DatabaseServices
{
    public class Point : IPoint
    {
        internal Point(int index, double offset, double elevation) { Index = index; Offset = offset; Elevation = elevation; }

        public int Index { get; internal set; }
        public double Station { get; internal set; }
        public double Offset { get; set; }
        public double Elevation { get; set; }
        public CodeCollection Codes { get; } = new CodeCollection();
        /// <summary>A point that closes a loop of links (the first point met again).</summary>
        public bool IsLoopPoint { get; set; }
        /// <summary>A point the corridor keeps but does not display.</summary>
        public bool IsHidden { get; set; }
    }
}
