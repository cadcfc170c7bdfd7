namespace Bentley.RalmeNo.Geometry
{
    public partial class SurfaceElementResult
    {
        /// <summary>What a surface operation came to; its value is the result's status.</summary>
        public enum SurfaceHelperResult
        {
            PerformedOK = 0,
            NoResult = 1,
        }

        public SurfaceElementResult(SurfaceElement surface, SurfaceHelperResult status) : this(surface, (int)status)
        {
        }
    }
}
