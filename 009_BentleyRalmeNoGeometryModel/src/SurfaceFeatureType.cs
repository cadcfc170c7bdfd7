/*
 * Values 0 to 9 run in order; then come GraphicBreak 13, BreakVoid 25 and DrapeBoundary 28, which
 * are written out of order on one line.
 */
namespace Bentley.RalmeNo.GeometryModel
{
        public enum SurfaceFeatureType
        {
            Boundary = 0,
            BreakLine = 1,
            SoftBreakLine = 2,
            TriangleBreakLine = 3,
            Contour = 4,
            Void = 5,
            Hole = 6, Island = 7, DrapeVoid = 8, Point = 9, DrapeBoundary = 28, BreakVoid = 25, GraphicBreak = 13
        }
}
