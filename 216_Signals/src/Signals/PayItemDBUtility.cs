using Common;
using System.IO;
using Bentley.DgnPlatformNET;

namespace Signals
{
    /// <summary>
    /// Resolves where a shared standards file lives: the standards data variable first, then the
    /// organization folder.
    /// </summary>
    public static class PayItemDBUtility
    {
        public static string GetDatabaseLocation(string dbFileName)
        {
            // Prefer the standards data variable, then the Organization level
            if (ConfigurationManager.IsVariableDefined("PELTELIN_STANDARDSDATA"))
            {
                // This exists lets the user partition to another location, or to another file or name
                string _standardsData = ConfigurationManager.GetVariable("PELTELIN_STANDARDSDATA");
                // The file is not checked for existence on this path, so callers get a path that
                // may not exist.
                return Path.Combine(_standardsData, dbFileName);
            }

            // Get the Organization variable
            string _peltelinOrganizationDirectory = OrganizationUtility.PELTELINOrganization();

            // Check if we can find it
            if (string.IsNullOrWhiteSpace(_peltelinOrganizationDirectory))
            {
                LogUtility.LogTrace("Unable to find registry key,  PELTELIN_ORGANIZATION");
                // Empty string means "not found"; callers test with File.Exists, which is false
                // for an empty path.
                return string.Empty;
            }

            // Build our network path
            string _databaseLocation = Path.Combine(_peltelinOrganizationDirectory, @"PELTELIN\StandardsData\" + dbFileName);

            // If the Organization file exists, use that
            if (File.Exists(_databaseLocation))
                return _databaseLocation;

            return string.Empty;

        } // GetDatabaseLocation
    } // PayItemDBUtility
} // Namespace
