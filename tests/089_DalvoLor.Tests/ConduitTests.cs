/*
 * Loads the DalvoLor add-in into the ustation host and exercises its conduit drawing tool. The
 * constructor resets the host, creates a new design file in a temp folder, creates a CONDUIT level
 * and loads the add-in, keeping the load output. Drawing tests set the static Program.conduit pay
 * item, install DrawConduitLines, then key in data points and a reset. Dispose clears that static
 * and resets the host, so the next test starts from nothing; parallel runs are off because this
 * state is shared.
 */
using System;
using System.IO;
using System.Linq;
using Bentley.Host;
using DalvoLor;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DalvoLor.Tests
{
    /// <summary>The conduit add-in loaded into ustation.exe's dispatch, on a design file made for each test.</summary>
    public class ConduitTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "dalvolor-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DalvoLor.dll");
        private readonly string loadOutput;

        public ConduitTests()
        {
            Directory.CreateDirectory(dir);
            // Resetting before any key-in clears host state left by another test class.
            Ustation.Ustation.Reset();
            // The design file and level exist before the add-in loads, so its start-up sees an
            // open file.
            loadOutput = Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "conduit.dgn") + "\"", "level create CONDUIT",
                "mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            // Program.conduit is static and would otherwise carry one test's pay item into the
            // next.
            Program.conduit = null;
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static Conduits Conduit(string layer)
        {
            // The Id contains spaces; the written pay item number is expected without them ("630 2
            // 11" becomes "630211").
            return new Conduits(new PayItem { attributes = new Attributes { Id = "630 2 11", Description = "CONDUIT", Layer = layer } });
        }

        [Fact]
        public void Start_RunsAndRoutesItsKeyins()
        {
            Assert.DoesNotContain("failed", loadOutput);
            // The add-in's start-up sets the log, so a non-null log shows Start ran.
            Assert.NotNull(Program.log);
            // Keys in an unused subcommand to check the add-in's command table routes it without a
            // failure or an unknown key-in.
            string output = Ustation.Ustation.Run("DalvoLor NotUsed");
            Assert.DoesNotContain("Key-in failed", output);
            Assert.DoesNotContain("Unknown key-in", output);
        }

        /// <summary>Draw Conduit's tool (what the button installs): data points, then reset writes a line string on the pay
        /// item's level with the pay item on it, and the tool starts over.</summary>
        [Fact]
        public void DrawConduit_WritesLineStringWithPayItem()
        {
            Program.conduit = Conduit("CONDUIT");
            DrawConduitLines.InstallNewInstance();
            // Three data points, then a reset, end the line string with three vertices.
            string output = Ustation.Ustation.Run("point absolute 0,0", "point absolute 10,0", "point absolute 10,5", "reset");
            Assert.DoesNotContain("Key-in failed", output);

            ElementData line = HostRuntime.ActiveModel.Elements.Single();
            Assert.Equal("LineString", line.Type);
            Assert.Equal("CONDUIT", line.Level);
            Assert.Equal(3, line.Points.Count);
            Assert.Equal("630211", line.Values["ConduitIT.PayItemNumber"]);
            Assert.Equal("CONDUIT", line.Values["ConduitIT.PayItemDescription"]);
            // The unit of measure comes from the tool, not from the pay item built in Conduit.
            Assert.Equal("LF", line.Values["ConduitIT.UnitOfMeasure"]);
            // After the reset the same tool type stays active, ready for the next line.
            Assert.IsType<DrawConduitLines>(HostRuntime.ActiveTool);
        }

        /// <summary>A pay item whose level the file lacks: the line string is still written, with the pay item on it.</summary>
        [Fact]
        public void DrawConduit_OnALevelTheFileLacksStillWritesTheLine()
        {
            // This level is never created, so the element cannot go on a matching level.
            Program.conduit = Conduit("NO SUCH LEVEL");
            DrawConduitLines.InstallNewInstance();
            Ustation.Ustation.Run("point absolute 0,0", "point absolute 10,0", "reset");

            ElementData line = HostRuntime.ActiveModel.Elements.Single();
            // Two data points give a two-vertex line string.
            Assert.Equal(2, line.Points.Count);
            Assert.Equal("630211", line.Values["ConduitIT.PayItemNumber"]);
        }

        [Fact]
        public void DrawConduit_ResetBeforeAnyPointWritesNothing()
        {
            Program.conduit = Conduit("CONDUIT");
            DrawConduitLines.InstallNewInstance();
            // A reset with no data points ends the tool without writing an element.
            Ustation.Ustation.Run("reset");
            Assert.Empty(HostRuntime.ActiveModel.Elements);
        }
    }
}
