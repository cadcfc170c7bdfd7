// Stand-in for the civil engine's terrain helpers (Bentley.RalmeNo.TerrainModel.Helper): draping a linear element's
// points on a terrain and the profiles of the draped line, done with 032's DTM and 013's profile elements (whose work is
// native and cannot run here).
using System.Collections.Generic;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.TerrainModel
{
    public static class Helper
    {
        /// <summary>The points draped on the terrain.</summary>
        public static DTMDrapedLinearElement DTMDrapeLinearPoints(DTM dtm, LinearPointCollection points)
        {
            return dtm.DrapeLinearPoints(points.Select(point => point.Coordinates).ToList());
        }

        /// <summary>The profile (distance along, elevation) of every draped point that lies on the terrain.</summary>
        public static ProfileElement DTMDrapedLinearElementGetProfile(DTMDrapedLinearElement drape)
        {
            return Profile(OnSurface(drape));
        }

        /// <summary>
        /// The profile of the draped points where the line crosses a triangle side or vertex (where the terrain's grade
        /// breaks), with the first and last points on the terrain.
        /// </summary>
        public static ProfileElement DTMDrapedLinearElementGetBreaklineProfile(DTMDrapedLinearElement drape)
        {
            var points = OnSurface(drape);
            var breaks = points.Where((point, i) => i == 0 || i == points.Count - 1 ||
                point.Code == DTMDrapedLinearElementPointCode.PointOrSide).ToList();
            return Profile(breaks);
        }

        private static List<DTMDrapedLinearElementPoint> OnSurface(DTMDrapedLinearElement drape)
        {
            return drape.Where(point => point.Code != DTMDrapedLinearElementPointCode.External &&
                point.Code != DTMDrapedLinearElementPointCode.Void).ToList();
        }

        private static ProfileElement Profile(List<DTMDrapedLinearElementPoint> points)
        {
            if (points.Count < 2)
                return null;
            return ProfileLineString.Create1(points.Select(point => new DPoint3d(point.DistanceAlong, point.Coordinates.Z, 0)).ToArray());
        }
    }
}
