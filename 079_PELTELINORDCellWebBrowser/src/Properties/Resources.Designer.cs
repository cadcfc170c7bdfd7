namespace PELTELIN.ORD.CellWebBrowser.Properties
{
    /// <summary>
    /// The add-in's strings (Properties/Resources.resx): the catalogue page each browse key-in shows, relative to the
    /// Cell folder.
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("PELTELIN.ORD.CellWebBrowser.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static string BrowseRoadwayPage => ResourceManager.GetString("BrowseRoadwayPage");
        internal static string BrowseRightOfWayPage => ResourceManager.GetString("BrowseRightOfWayPage");
        internal static string BrowseStructuresPage => ResourceManager.GetString("BrowseStructuresPage");
        internal static string BrowsePhotogrammetryPage => ResourceManager.GetString("BrowsePhotogrammetryPage");
    }
}
