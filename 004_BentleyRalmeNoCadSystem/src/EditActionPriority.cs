/*
 * Ranks edit actions by integer priority, from Highest at 1000 down to Lowest at -1000.
 */
namespace Bentley.RalmeNo.CadSystem
    {
    public enum EditActionPriority
        {
        Highest = 1000,

        UserCommon = 700,
        CommonManipulation = 500,
        ElementSpecific = 400,
        UserSelection = 350,
        Selection = 300,
        UserClipboard = 250,
        Clipboard = 200,
        UserDelete = 150,
        Delete = 100,
        UserProperties = 50,
        Properties = 0,
        /// <summary>
        /// Default is an alias, so it equals ElementSpecific at 400.
        /// </summary>
        Default = ElementSpecific,

        Lowest = -1000
        }
    }
