/*
 * Tests the Services.Core utilities on small worked cases: polyline bounds and lengths, points on
 * a polyline found by station, by the nearest point in space and by a crossing line, national grid
 * coordinates from latitude and longitude, reading NTF tiles from data files beside the test
 * assembly, finding linear referencing plug-ins in this very assembly, checking complex locations
 * against a named feature, and interpolating along a key-point scale. The three concrete
 * LinearReferencingSystem classes and the abstract one are declared here to be found by
 * SystemManager.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Bentley.Services.Core.Geometry;
using Bentley.Services.Core.LinearReferencing;
using Bentley.Services.Core.NationalGrid;
using Bentley.Services.Core.Utilities;
using Xunit;

namespace ServicesCore.Tests
{
    public class PolylineTests
    {
        private static Polyline LShape()
        {
            // The first leg runs 10 along X on the ground; the second runs 10 along Y while
            // climbing 5, so its 3D length is √125.
            return new Polyline(new[] { new Point3D(0, 0, 0), new Point3D(10, 0, 0), new Point3D(10, 10, 5) });
        }

        [Fact]
        public void BoundsAndLengths()
        {
            var polyline = LShape();
            Assert.Equal(new[] { 0.0, 10.0, 0.0, 10.0, 0.0, 5.0 },
                new[] { polyline.MinX, polyline.MaxX, polyline.MinY, polyline.MaxY, polyline.MinZ, polyline.MaxZ });
            // Plan length ignores height: 10 + 10.
            Assert.Equal(20.0, polyline.PlanLength, 9);
            Assert.Equal(10 + Math.Sqrt(125), polyline.Length3D, 9);
        }

        [Fact]
        public void PointAtStationLiesOnTheSegmentItReaches()
        {
            // Station 4 falls on the first leg, 4 units from its start.
            var point = new PolylinePoint(LShape(), 4.0);
            Assert.Equal(4.0, point.X, 9);
            Assert.Equal(0.0, point.Y, 9);
            Assert.Equal(0, point.LineSegment.Index);
            // A leg heading along +X has a bearing of π/2.
            Assert.Equal(Math.PI / 2, point.Bearing, 9);

            var beyond = new PolylinePoint(LShape(), 100.0);
            // Station 100 lies past the polyline's end, so no point is found: a NaN station and no
            // segment.
            Assert.True(double.IsNaN(beyond.Station));
            Assert.Null(beyond.LineSegment);
        }

        [Fact]
        public void PointProjectsOntoTheNearestSegment()
        {
            // The foot of the normal in space: t = (4*10 + 0*5) / 125 along the rising second segment.
            var point = new PolylinePoint(LShape(), new Point3D(12, 4, 0));
            // With t = 0.32 the foot is (10, 0.32·10, 0.32·5) = (10, 3.2, 1.6), about 2.68 away,
            // nearer than the first leg's closest point (10, 0, 0) at √20 ≈ 4.47.
            Assert.Equal(10.0, point.X, 9);
            Assert.Equal(3.2, point.Y, 9);
            Assert.Equal(1.6, point.Z, 9);
            Assert.Equal(1, point.LineSegment.Index);
            // The station counts in 3D length: the whole first leg plus 0.32 of the second.
            Assert.Equal(10.0 + 0.32 * Math.Sqrt(125), point.Station, 9);
        }

        [Fact]
        public void CrossingLineMeetsThePolylineFirstWhereItStarts()
        {
            // The vertical line x = 5 crosses the first leg at (5, 0), 5 along it.
            var cut = new Line2D(new Point2D(5, -5), new Point2D(5, 20));
            var point = new PolylinePoint(LShape(), cut);
            Assert.Equal(5.0, point.X, 9);
            Assert.Equal(0.0, point.Y, 9);
            Assert.Equal(5.0, point.Station, 9);

            // The line x = 20 meets neither leg, so the station is NaN.
            var miss = new PolylinePoint(LShape(), new Line2D(new Point2D(20, -5), new Point2D(20, 20)));
            Assert.True(double.IsNaN(miss.Station));
        }
    }

    public class NationalGridTests
    {
        [Fact]
        public void LatitudeAndLongitudeGiveGridCoordinatesWithTheDatumShift()
        {
            // The Ordnance Survey's worked example (52°39'27.2531"N, 1°43'4.5177"E) projects to E 651409.903,
            // N 313177.270 on the Airy ellipsoid; the point then gets the tile's datum shift of about +100 m east and
            // -60 m north.
            double latitude = 52 + 39 / 60.0 + 27.2531 / 3600.0;
            double longitude = 1 + 43 / 60.0 + 4.5177 / 3600.0;
            var point = new LatLongDerivedPoint(EllipsoidType.Osgb36, latitude, longitude);
            Assert.InRange(point.Easting - 651409.903, 85.0, 110.0);
            Assert.InRange(point.Northing - 313177.270, -85.0, -40.0);
            // X and Y repeat Easting and Northing.
            Assert.Equal(point.Easting, point.X);
            Assert.Equal(point.Northing, point.Y);
        }

        [Fact]
        public void NtfTileGivesItsSpotHeights()
        {
            // The tile is read from the Data folder in the test's output directory.
            var tile = new NtfTile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "SX99.ntf"));
            var point = Assert.Single(tile.PointData);
            Assert.Equal(400250.0, point.X, 6);
            Assert.Equal(100750.0, point.Y, 6);
            Assert.Equal(123.4, point.Z, 6);
        }

        [Fact]
        public void NtfTileKeepsOnlyTheChosenFeatures()
        {
            // Spot heights (0027) and index contours (0075) are kept; another point (0028) and ordinary contours
            // (0074), after a kept feature of either kind, are not.
            var tile = new NtfTile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "SX98.ntf"));
            Assert.Equal(new[] { 400250.0, 400350.0 }, tile.PointData.Select(p => p.X));
            var line = Assert.Single(tile.LineData);
            // The one kept contour has two vertices, both at its height of 100.
            Assert.Equal(new[] { 400100.0, 400300.0 }, line.Select(p => p.X));
            Assert.All(line, p => Assert.Equal(100.0, p.Z, 6));
        }
    }

    /// <summary>
    /// Found by SystemManager when it scans this assembly; no dependencies, so it always stays.
    /// </summary>
    public class WorkingSystem : LinearReferencingSystem
    {
        public override string UserFriendlyPlugInName { get { return "Route"; } }
        public override void TestForDependencies() { }
    }

    public class OtherWorkingSystem : LinearReferencingSystem
    {
        public override string UserFriendlyPlugInName { get { return "Milepost"; } }
        public override void TestForDependencies() { }
    }

    public class MissingDependencySystem : LinearReferencingSystem
    {
        public override string UserFriendlyPlugInName { get { return "Rail"; } }
        /// <summary>
        /// Reporting a missing file marks this plug-in as lacking a dependency.
        /// </summary>
        public override void TestForDependencies() { throw new FileNotFoundException("rail.dll"); }
    }

    /// <summary>
    /// Abstract, so no instance can be made; the three names below show it adds no system.
    /// </summary>
    public abstract class AbstractSystem : LinearReferencingSystem
    {
    }

    public class PlugInTests
    {
        [Fact]
        public void SystemsAreFoundInAssembliesAndThoseMissingDependenciesDropped()
        {
            var manager = new SystemManager();
            // The scan covers only this test assembly.
            manager.Fill(new[] { new FileInfo(typeof(PlugInTests).Assembly.Location) });
            // The three concrete systems come back by friendly name, here in alphabetical order.
            Assert.Equal(new[] { "Milepost", "Rail", "Route" }, manager.UserFriendlyNames());

            // Each system's dependency check runs; Rail's throws, so it is removed.
            manager.StripInvalidSystems();
            Assert.Equal(new[] { "Milepost", "Route" }, manager.UserFriendlyNames());
            Assert.IsType<WorkingSystem>(Assert.Single(manager.SystemsByFriendlyName("Route")));
            // The name lookup is case-sensitive: "route" finds nothing.
            Assert.Empty(manager.SystemsByFriendlyName("route"));
        }
    }

    public class LocationTests
    {
        private static Dictionary<string, LinearFeature> Features()
        {
            // A straight road 100 long heading along +Y.
            var road = new LinearFeature("A1", new Polyline(new[] { new Point3D(0, 0, 0), new Point3D(0, 100, 0) }));
            return new Dictionary<string, LinearFeature> { { road.Name, road } };
        }

        private static SerializableSimpleLocation At(string feature, double station, double offset)
        {
            return new SerializableSimpleLocation { FeatureName = feature, Station = station, Offset = offset };
        }

        [Fact]
        public void ComplexLocationIsValidWhenItsOffsetMatchesItsPoints()
        {
            var location = new SerializableComplexLocation
            {
                AnchorLocation = At("A1", 10, 0),
                FinalLocation = At("A1", 10, 5),
                Offset = 5.0004,
            };
            // Both points sit at station 10; offsets 0 and 5 put them 5 apart, and 5.0004 is close
            // enough to pass.
            Assert.Equal(LocationValidity.Ok, location.CheckValidity(Features()));

            location.Offset = 6;
            // An offset of 6 is 1 away from the points' spacing and fails.
            Assert.Equal(LocationValidity.ComplexOffsetDoesNotMatch, location.CheckValidity(Features()));
        }

        [Fact]
        public void InvalidPointsAreReportedFinalFirst()
        {
            var features = Features();
            // With no anchor or final location set, the location counts as null.
            Assert.Equal(LocationValidity.LocationIsNull, new SerializableComplexLocation().CheckValidity(features));
            Assert.Equal(LocationValidity.FeatureDoesNotExist,
                new SerializableComplexLocation { AnchorLocation = At("B2", 10, 0), FinalLocation = At("B9", 10, 0) }.CheckValidity(features));
            // Station 500 lies past the road's end at 100, so the anchor cannot be placed.
            Assert.Equal(LocationValidity.InvalidAnchorPoint,
                new SerializableComplexLocation { AnchorLocation = At("A1", 500, 0), FinalLocation = At("A1", 10, 0) }.CheckValidity(features));
            // A final point with an offset but a NaN station is refused as offset-only.
            Assert.Equal(LocationValidity.OffsetPointOnly,
                new SerializableComplexLocation { AnchorLocation = At("A1", 10, 0), FinalLocation = At("A1", double.NaN, 3) }.CheckValidity(features));
        }
    }

    public class InterpolationTests
    {
        [Fact]
        public void ValuesAndLocationsInterpolateBetweenKeyPoints()
        {
            // Key points are given out of order; the results below show they are used in location
            // order.
            var scale = new InterpolationScale
            {
                new InterpolationKeyPoint(10, 100),
                new InterpolationKeyPoint(0, 0),
                new InterpolationKeyPoint(20, 150),
            };
            // Location 5 is halfway from (0, 0) to (10, 100), giving 50.
            Assert.Equal(50.0, scale.ValueAtLocation(5), 9);
            // Location 15 is halfway from (10, 100) to (20, 150), giving 125.
            Assert.Equal(125.0, scale.ValueAtLocation(15), 9);
            // The reverse lookup finds only one location for 125 on this rising scale: 15.
            Assert.Equal(15.0, scale.LocationsAtRange(125).Single(), 9);
        }
    }
}
