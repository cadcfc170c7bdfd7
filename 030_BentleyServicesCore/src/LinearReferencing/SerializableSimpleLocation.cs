using System;
using System.Collections.Generic;

namespace Bentley.Services.Core.LinearReferencing
{
    /// <summary>
    /// A location as stored: the feature's name, the station and offset, and the point's coordinates when known (NaN
    /// for a value not given).
    /// </summary>
    [Serializable]
    public class SerializableSimpleLocation
    {
        public SerializableSimpleLocation()
        {
            Station = Offset = X = Y = double.NaN;
        }

        public SerializableSimpleLocation(SimpleLocation location)
        {
            FeatureName = location.Feature == null ? null : location.Feature.Name;
            Station = location.Station;
            Offset = location.Offset;
            X = location.Point.X;
            Y = location.Point.Y;
        }

        public string FeatureName { get; set; }
        public double Station { get; set; }
        public double Offset { get; set; }
        public double X { get; set; }
        public double Y { get; set; }

        /// <summary>No feature, station, offset or point given.</summary>
        public bool IsNull
        {
            get { return string.IsNullOrEmpty(FeatureName) && double.IsNaN(Station) && double.IsNaN(Offset) && double.IsNaN(X) && double.IsNaN(Y); }
        }

        /// <summary>
        /// Whether the location can be placed on its feature: a feature that exists, a station on it (an offset alone
        /// places nothing), and stored coordinates, when given, within 0.001 of the point the station and offset give.
        /// </summary>
        public LocationValidity CheckValidity(Dictionary<string, LinearFeature> linearFeatures)
        {
            if (IsNull)
                return LocationValidity.LocationIsNull;
            if (double.IsNaN(Station))
                return double.IsNaN(Offset) ? LocationValidity.InvalidPoint : LocationValidity.OffsetPointOnly;
            LinearFeature feature;
            if (FeatureName == null || !linearFeatures.TryGetValue(FeatureName, out feature))
                return LocationValidity.FeatureDoesNotExist;
            if (Station < 0 || Station > feature.Length)
                return LocationValidity.InvalidStation;
            var point = SimpleLocation.PointAt(feature, Station, Offset);
            if (double.IsNaN(point.X) || double.IsNaN(point.Y))
                return LocationValidity.InvalidStationOffsetCombination;
            if (!double.IsNaN(X) && !double.IsNaN(Y) && Math.Sqrt((point.X - X) * (point.X - X) + (point.Y - Y) * (point.Y - Y)) > 0.001)
                return LocationValidity.PointsDoNotMatch;
            return LocationValidity.Ok;
        }
    }
}
