using Bentley.GeometryNET;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>  Describes a hit on an element, extending the properties of ObjectKey through IDisplayPath </summary>
    public interface IHitPath : ISelectionPath
    {
        /// <summary>  Source of the Hit. </summary>
        HitSource HitSource { get; }

        /// <summary>  point on a displayable item near the hit path. </summary>
        DPoint3d HitPoint { get; }

        /// <summary>  point that was used to test this hit path. </summary>
        DPoint3d TestPoint { get; }

        /// <summary>  some Geometric Details, if available. </summary>
        IGeomDetail GeomDetail { get; }
    }
}
