/*
 * A Line3D that also carries an index and start and end stations, all settable only inside this
 * assembly.
 */
using System;

namespace Bentley.Services.Core.Geometry
{
    [Serializable]
    public class PolylineSegment : Line3D
    {
        internal PolylineSegment(Point3D startPoint, Point3D endPoint, int index) : base(startPoint, endPoint)
        {
            Index = index;
        }

        /// <summary>
        /// The constructor leaves both stations at 0 until they are assigned.
        /// </summary>
        public double StartStation { get; internal set; }
        public double EndStation { get; internal set; }
        public int Index { get; internal set; }
    }
}
