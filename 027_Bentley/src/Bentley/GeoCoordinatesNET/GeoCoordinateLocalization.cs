namespace Bentley.GeoCoordinatesNET
{
    using System.Resources;

    /// <summary>
    /// The coordinate-system libraries' display strings, by key (GeoCoordinateLocalization.resx); a key
    /// the table lacks is shown as it is.
    /// </summary>
    public static class GeoCoordinateLocalization
    {
        private static readonly ResourceManager s_resources =
            new ResourceManager("Bentley.GeoCoordinatesNET.GeoCoordinateLocalization", typeof(GeoCoordinateLocalization).Assembly);

        public static string GetLocalizedString(string key)
        {
            if (string.IsNullOrEmpty(key))
                return key;
            return s_resources.GetString(key) ?? key;
        }

        /// <summary>
        /// The table's string for the key; null when the table has none (the key is not put in its place).
        /// </summary>
        public static string GetLocalizedStringNoSubst(string key)
        {
            if (string.IsNullOrEmpty(key))
                return null;
            return s_resources.GetString(key);
        }
    }
}
