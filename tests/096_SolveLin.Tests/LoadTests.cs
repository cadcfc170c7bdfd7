/*
 * Loads the add-in DLL by its path in the test output folder through the host's key-in runner,
 * loads it again by name, then unloads it. One Run call gives the text of all three key-ins, and
 * the test checks it for four messages by substring.
 */
using System;
using System.IO;
using Xunit;

namespace SolveLin.Tests
{
    /// <summary>The add-in loaded and unloaded through ustation.exe's key-in dispatch.</summary>
    public class LoadTests
    {
        [Fact]
        public void MdlLoadThenUnload_RunsTheAddInAndUnloadsIt()
        {
            string addIn = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LabelShapesWithAreaId.dll");
            Ustation.Ustation.Reset();

            string output = Ustation.Ustation.Run("mdl load \"" + addIn + "\"", "mdl load LabelShapesWithAreaId", "mdl unload LabelShapesWithAreaId");

            Assert.Contains("Loaded LabelShapesWithAreaId (SolveLin.LabelShapesWithAreaId, 0 key-ins)", output);
            Assert.Contains("LabelShapesWithAreaId Run returned 0", output);
            Assert.Contains("MDL application LabelShapesWithAreaId is already loaded", output);
            Assert.Contains("Unloaded LabelShapesWithAreaId", output);
        }
    }
}
