using System;
using Bentley.TerrainModelNET;
using Xunit;

namespace Bentley.TerrainModelNET.Tests
{
    // The terrain engine is native and not in the tree: its calls fail here ("method has zero rva"). What runs is the
    // managed checking the wrappers do before they reach it.
    public class DTMTests
    {
        [Fact]
        public void AZeroHandleIsRefusedBeforeAnyNativeCall()
        {
            ArgumentNullException error = Assert.Throws<ArgumentNullException>(() => DTM.FromHandle(IntPtr.Zero));
            Assert.Equal("handle", error.ParamName);
        }
    }
}
