using System.Collections.Generic;

using Bentley.RalmeNo.Graphics;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>   Enumerator for Elements that lie near the given point. </summary>
    public interface IElementPicker : IEnumerator<IHitPath>
    {
        /// <summary>
        /// Performs a point search around a point for located element hits in the model or references of the viewport.
        /// </summary>
        /// <param name="viewport">     The viewport whose models will be used for the search. </param>
        /// <param name="locateSource"> Source of the located hit (may not matter for pick) </param>
        /// <param name="pickPointWorld">World point around which to search </param>
        /// <param name="pickApertureWorld"> distance from center measured around the aperture of the point. </param>
        /// <param name="maxHits">      The maximum hits to pick. Use Int32.MaxValue for unlimited. </param>
        /// <param name="boresiteFlag"> Is point where camera is looking? </param>
        /// <remarks>   Call DoPickElements  to use the enumerator. </remarks>
        void DoPickElements(IViewport viewport, HitSource locateSource, DPoint3d pickPointWorld, double pickApertureWorld, int maxHits, bool boresiteFlag);
    }

    /// <summary>
    /// Reached through IHitPath.GeomDetail, which is filled only when details are available, so
    /// callers must allow for it being absent.
    /// </summary>
    public interface IGeomDetail
    {
        /// <summary>
        /// Priority of this hit, usable for ranking the picker's hits.
        /// </summary>
        HitPriority HitPriority { get; }
    }


}
