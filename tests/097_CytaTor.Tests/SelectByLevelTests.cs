/*
 * Each test gets a fresh host and its own temp folder. The constructor draws a design file with
 * lines on two levels across two models, loads the add-in and starts its selection tool. The tests
 * then send data-point and reset key-ins and read the host's selection as sorted element ids. The
 * host is reached through static calls, so parallel runs are turned off. Dispose resets the host
 * again and deletes the folder.
 */
using System;
using System.IO;
using System.Linq;
using Bentley.Host;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CytaTor.Tests
{
    /// <summary>The select-by-level tool started by its key-in and driven by data points and resets through ustation.exe.</summary>
    public class SelectByLevelTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test writes its design file into a
        /// folder of its own.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "cytator-" + Guid.NewGuid().ToString("N"));

        public SelectByLevelTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            // Level Curb: elements 1 (Default) and 4 (Sheet); level Walls: elements 2 and 3 (Default).
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "levels.dgn") + "\"",
                "level create Curb", "level create Walls",
                "active level Curb", "place line 0,0 10,0",
                "active level Walls", "place line 0,5 10,5", "place arc 20,0 2 0 360",
                "model create Sheet", "active level Curb", "place line 0,0 3,0",
                "model active Default",
                "mdl load CytaTor", "CytaTor SelectionTool1");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static long[] Selected()
        {
            // Sorting makes the comparison independent of the order in which the selection holds
            // its elements.
            return HostRuntime.Selection.Select(e => e.Id).OrderBy(id => id).ToArray();
        }

        [Fact]
        public void DataPoint_SelectsEveryElementOnThePickedElementsLevelInAllModels_AndResetEmptiesIt()
        {
            // The point 5,0.2 lies 0.2 off the Curb line from 0,0 to 10,0. The expected ids 1 and
            // 4 include the line drawn in the Sheet model.
            string output = Ustation.Ustation.Run("point absolute 5,0.2");

            Assert.Contains("[Prompt] Selected Level Curb", output);
            Assert.Equal(new long[] { 1, 4 }, Selected());

            // The point 22,0 lies on the circle of radius 2 about 20,0, which is on Walls. The
            // selection becomes 2 and 3 and no longer holds 1 and 4.
            Ustation.Ustation.Run("point absolute 22,0");
            Assert.Equal(new long[] { 2, 3 }, Selected());

            Ustation.Ustation.Run("reset");
            Assert.Empty(Selected());
        }

        [Fact]
        public void DataPoint_AwayFromEveryElement_KeepsTheSelectionAndTheTool()
        {
            Ustation.Ustation.Run("point absolute 5,0");
            // The point 50,50 is far from every drawn element, so nothing is picked.
            string output = Ustation.Ustation.Run("point absolute 50,50");

            Assert.DoesNotContain("Selected Level", output);
            Assert.Equal(new long[] { 1, 4 }, Selected());
            Assert.Equal("SelectionTool1", HostRuntime.ActiveTool.GetType().Name);
        }
    }
}
