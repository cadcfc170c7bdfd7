namespace Bentley.RalmeNo.GraphicalFiltersModel
{
    /// <summary>
    /// Constants of the graphical filters model.
    /// </summary>
    internal class Constants
    {
        /// <summary>
        /// Root name of the localizable strings resources.
        /// </summary>
        public const string LOCALIZABLE_STRINGS_RESOURCES_ROOT = "Bentley.RalmeNo.GraphicalFiltersModel.LocalizableStrings";

        /// <summary>
        /// Constructor
        /// </summary>
        public Constants() { }
    } // Constants
}
