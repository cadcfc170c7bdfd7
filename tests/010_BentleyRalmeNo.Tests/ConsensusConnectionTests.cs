/*
 * Each test gets a fresh design file. The constructor resets the host, creates road.dgn holding
 * one line, and clears the helper's cached active model. Dispose resets the host again and deletes
 * the folder. The tests then check that connection queries find nothing, and they check the
 * helper's unit, precision and bearing output.
 */
using System;
using System.IO;
using System.Linq;
using Bentley.MstnPlatformNET;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.SDK;
using Xunit;

namespace BentleyRalmeNo.Tests
{
    /// <summary>The SDK's connection to a model's civil data and its unit and bearing formatting, on design files made in
    /// ustation.exe for each test (the host's files hold no civil model: the civil engine is native).</summary>
    public class ConsensusConnectionTests : IDisposable
    {
        /// <summary>
        /// The Guid gives each test instance its own folder.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "sdkconnection-" + Guid.NewGuid().ToString("N"));

        public ConsensusConnectionTests()
        {
            Directory.CreateDirectory(dir);
            // The reset comes first, so no design file from an earlier test is still open.
            Ustation.Ustation.Reset();
            // Creates the file and places one line from (0,0) to (100,0), the element the
            // alignment test reads.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "road.dgn") + "\"", "place line 0,0 100,0");
            // Clears GeometryHelper's stored active model so that it does not keep the previous
            // test's model.
            GeometryHelper.m_activeModel = null;
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        [Fact]
        public void ConnectionToTheActiveModelFindsNoCivilModel()
        {
            using (ConsensusConnection connection = new ConsensusConnection(Session.Instance.GetActiveDgnModel()))
            {
                // All three lookups find nothing; GetOrCreate also returns null here.
                Assert.Empty(connection.GetAllGeometricModels());
                Assert.Null(connection.GetActiveGeometricModel());
                Assert.Null(connection.GetOrCreateGeometricModel());
            }
        }

        [Fact]
        public void ElementOfNoCivilModelIsNoAlignment()
        {
            // The first element is the line placed in the constructor.
            Bentley.DgnPlatformNET.Elements.Element line = Session.Instance.GetActiveDgnModel().GetElements().First();
            using (ConsensusConnection connection = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
            {
                Assert.Null(Alignment.CreateFromElement(connection, line));
            }
        }

        [Fact]
        public void ConnectionRefusesUseAfterDisposeAndNoModel()
        {
            ConsensusConnection connection = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef());
            connection.Dispose();
            // ToList enumerates the result inside the lambda, so Throws sees the exception whether
            // it comes from the call or from enumeration.
            Assert.Throws<ObjectDisposedException>(() => connection.GetAllGeometricModels().ToList());
            // A null model is rejected when the connection is constructed.
            Assert.Throws<ArgumentNullException>(() => new ConsensusConnection((Bentley.DgnPlatformNET.DgnModel)null));
        }

        [Fact]
        public void UnitsAndPrecisionFollowTheModelsResolution()
        {
            // The stand-in's models keep 10000 UORs in a master unit (the meter).
            Assert.Equal(2.5, GeometryHelper.ConvertUORToMeter(25000), 9);
            // With 10000 UORs per meter, 25000 UORs is 2.5 m; the precision is 4 decimals, so
            // 12.345678 is shown as 12.3457.
            Assert.Equal(4, GeometryHelper.GetDesignFilePrecision());
            Assert.Equal("12.3457", GeometryHelper.FormatDistance(12.345678));
            // Converting master units to meters and back returns the input.
            Assert.Equal(3.0, GeometryHelper.ConvertMeterToMaster(GeometryHelper.ConvertMasterToMeter(3.0)), 9);
        }

        [Fact]
        public void DirectionsBecomeBearingsInTheirQuadrant()
        {
            // Directions are angles counter-clockwise from east, and bearings are measured from
            // north or south: pi/4 gives N 45 E, 3pi/4 gives N 45 W, -pi/6 (-30 degrees) gives S
            // 60 E and 200 degrees gives S 70 W.
            Assert.Equal("N 45^00'00\" E", GeometryHelper.FormatDirection(Math.PI / 4));
            Assert.Equal("N 45^00'00\" W", GeometryHelper.FormatDirection(3 * Math.PI / 4));
            Assert.Equal("S 60^00'00\" E", GeometryHelper.FormatDirection(-Math.PI / 6));
            Assert.Equal("S 70^00'00\" W", GeometryHelper.FormatDirection(200 * Math.PI / 180));
            // 77.49 degrees is 12.51 degrees east of north; 0.51 degree is 30.6 minutes, which is
            // 30 minutes 36 seconds.
            Assert.Equal("N 12^30'36\" E", GeometryHelper.FormatDirection((90 - 12.51) * Math.PI / 180));
        }
    }
}
