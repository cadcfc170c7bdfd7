using System;
using System.IO;
using Bentley.InRoads.Sdk;
using Bentley.InRoads.Sdk.Cogo;
using Xunit;

namespace InRoadsSdk.Tests
{
    // The SDK's start and the checks it makes before reaching the native engine (all other work is native).
    public class SdkTests
    {
        [Fact]
        public void InitializeStartsTheSdk()
        {
            SdkManager.Initialize();
        }

        [Fact]
        public void AlignmentFileVersionOfAMissingFileIsRefusedBeforeTheEngine()
        {
            string missing = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".alg");
            var error = Assert.Throws<Exception>(() => Project.GetFileVersion(missing));
            Assert.Equal("The file [" + missing + "] does not exist.", error.Message);
        }
    }
}
