using System;
using System.Collections.Generic;
using Bentley.Services.Core.Geometry;

namespace Bentley.Services.Core.LinearReferencing
{
    /// <summary>
    /// A location on a linear feature: a station along it and an offset across it (positive to the right of the
    /// direction of travel), and the point they give.
    /// </summary>
    public class SimpleLocation
    {
        public SimpleLocation(LinearFeature feature, double station, double offset)
        {
            Feature = feature;
            Station = station;
            Offset = offset;
            Point = PointAt(feature, station, offset);
        }

        /// <summary>
        /// The location a stored one describes, on its feature among the given ones; with calculatePoint, the point is
        /// worked out from the station and offset, otherwise the stored coordinates are taken.
        /// </summary>
        public SimpleLocation(Dictionary<string, LinearFeature> linearFeatures, SerializableSimpleLocation location, bool calculatePoint)
        {
            LinearFeature feature = null;
            if (location.FeatureName != null)
                linearFeatures.TryGetValue(location.FeatureName, out feature);
            Feature = feature;
            Station = location.Station;
            Offset = location.Offset;
            Point = calculatePoint ? PointAt(feature, Station, Offset) : new Point3D(location.X, location.Y, 0);
        }

        public LinearFeature Feature { get; }
        public double Station { get; }
        public double Offset { get; }

        /// <summary>The point; NaN coordinates when the station lies off the feature.</summary>
        public Point3D Point { get; }

        internal static Point3D PointAt(LinearFeature feature, double station, double offset)
        {
            if (feature == null || double.IsNaN(station) || station < 0 || station > feature.Length)
                return new Point3D(double.NaN, double.NaN, double.NaN);
            var along = new PolylinePoint(feature.Geometry, station);
            if (double.IsNaN(along.Station))
                return new Point3D(double.NaN, double.NaN, double.NaN);
            if (double.IsNaN(offset))
                offset = 0;
            return new Point3D(along.X + offset * Math.Cos(along.Bearing), along.Y - offset * Math.Sin(along.Bearing), along.Z);
        }
    }
}
