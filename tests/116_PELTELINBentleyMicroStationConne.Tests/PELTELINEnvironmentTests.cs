using Microsoft.Win32;
using PELTELIN.Bentley.MicroStation.Connect.Environment;
using Xunit;

namespace PELTELIN.Bentley.MicroStation.Connect.Tests
{
    /// <summary>PELTELINEnvironment's fields, read once from the host's HKLM key (Mono keeps the registry in files).</summary>
    public class PELTELINEnvironmentTests : System.IDisposable
    {
        private const string Key = @"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}";

        /// <summary>The key is written before the test method is compiled: the fields may be read as soon as it is.</summary>
        public PELTELINEnvironmentTests()
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(Key))
            {
                key.SetValue("ApplicationPath", @"C:\Program Files\Bentley\", RegistryValueKind.String);
                key.SetValue("Version", 0x10, RegistryValueKind.DWord);
                key.SetValue("ProductName", new[] { "a", "b" }, RegistryValueKind.MultiString);
                key.DeleteValue("InstallDir", false);
            }
        }

        public void Dispose()
        {
            Registry.LocalMachine.DeleteSubKeyTree(Key, false);
        }

        [Fact]
        public void Fields_ReadStringsDwordsAsDecimal_OtherKindsAndMissingValuesEmpty()
        {
            Assert.Equal(@"C:\Program Files\Bentley\", PELTELINEnvironment.ApplicationPath);
            Assert.Equal("16", PELTELINEnvironment.Version);
            Assert.Equal("", PELTELINEnvironment.ProductName);
            Assert.Equal("", PELTELINEnvironment.InstallDir);
        }
    }
}
