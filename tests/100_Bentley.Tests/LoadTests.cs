/*
 * Resets the host before and after the test, so it starts on a clean host and leaves one. The test
 * loads the add-in DLL by path, unloads it by name, and checks the output for Run's return value
 * and the unload message.
 */
using System;
using System.IO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RalriZo.Tests
{
    /// <summary>The add-in loaded and unloaded through ustation.exe's key-in dispatch.</summary>
    public class LoadTests : IDisposable
    {
        public LoadTests()
        {
            Ustation.Ustation.Reset();
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
        }

        [Fact]
        public void MdlLoad_RunsTheAddInAndUnloadRaisesItsEvents()
        {
            string output = Ustation.Ustation.Run(
                "mdl load \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RalriZo.dll") + "\"",
                "mdl unload RalriZo");

            Assert.Contains("RalriZo Run returned 0", output);
            Assert.Contains("Unloaded RalriZo", output);
        }
    }
}
