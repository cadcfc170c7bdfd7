/*
 * Calls ApplicationStartup's two configure methods directly, with no host session. It then reads
 * the plug-in's Properties.Settings back through reflection to check that each path was stored in
 * its user setting.
 */
using Xunit;

namespace PlaceBlockGroupCore.Tests
{
    /// <summary>The plug-in's public entries other add-ins call (no commands).</summary>
    public class EntryPointTests
    {
        private static object Setting(string name)
        {
            // Finds the settings type by its full name in the plug-in assembly, then reads the
            // static Default instance and the named property from it.
            var settings = typeof(ApplicationStartup).Assembly.GetType("PlaceBlockGroupCore.Properties.Settings");
            var instance = settings.GetProperty("Default").GetValue(null);
            return settings.GetProperty(name).GetValue(instance);
        }

        [Fact]
        public void ConfigureDatabaseLocations_SetTheUserSettings()
        {
            var startup = new ApplicationStartup();
            startup.ConfigurePayItemDatabaseLocation("/data/PayitemDB.xml");
            startup.ConfigureAECMergeDatabaseLocation("/data/AECMERGE.XML");
            Assert.Equal("/data/PayitemDB.xml", Setting("userPayItemDatabaseLocation"));
            Assert.Equal("/data/AECMERGE.XML", Setting("userAECMergeDatabaseLocation"));
        }
    }
}
