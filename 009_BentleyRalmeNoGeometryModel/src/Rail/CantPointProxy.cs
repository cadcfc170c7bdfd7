/*
 * Holds one station's cant values as a plain object that is not tied to any entity or constrained
 * point, so the caller owns its lifetime. Create fills in the station, cant, curvature and
 * transition from its arguments, then passes the point and the geometry to
 * StationPointHelper.SetStation. Scissors and Adverse stay false until the caller sets them.
 */
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel.Rail
{
    /// <summary>
    /// A newly allocated ICantStationPoint that the caller can manage.  It in no way is connected to any entities.
    /// </summary>
    public class CantPointProxy : ICantPoint, IStationPoint
    {
        public static CantPointProxy Create(double station, double cant, CurvatureBend curvatureType, ICantPoint.TransitionType transitionType, LinearElement geometry)
        {
            CantPointProxy point = new CantPointProxy() { Station = station, Cant = cant, Curvature = curvatureType, Transition = transitionType };
            StationPointHelper.SetStation(point, station, geometry);
            return point;
        }

        #region ICantPoint Implementation
        public bool Scissors { get; set; }
        public bool Adverse { get; set; }
        public CurvatureBend Curvature { get; set; }
        public ICantPoint.TransitionType Transition { get; set; }
        public double Cant { get; set; }
        #endregion

        #region IStationPoint Implementation
        public double Station
        {
            get;
            set;
        }

        public double SubComponentParameter { get; set; }

        public int SubComponentIndex { get; set; }
        #endregion

    }

}
