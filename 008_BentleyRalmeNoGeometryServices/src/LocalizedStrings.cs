namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Contains localized strings that can be used by data source providers in non-SS3 applications for provider connection options.
    /// </summary>
    public sealed class LocalizedStrings
    {
        /// <summary>
        /// The class has no instances and only carries keys. Each key string must match a resource
        /// name in this assembly's LocalizableStrings resources, or GetLocalizedString returns its
        /// XX-&lt;key&gt;-XX placeholder.
        /// </summary>
        private LocalizedStrings() { }

        /// <summary>
        /// Key that references a description of the repository file type.
        /// </summary>
        public static readonly string RepositoryFileTypes = "REPOSITORY_FILE_TYPES";

        /// <summary>
        /// Key that references a display label string for providers that allow editing model data. 
        /// </summary>
        public static readonly string AllowEditingDisplayLabel = "ALLOW_EDITING_DISPLAY_LABEL";

        /// <summary>
        /// Key that references a "Yes" string to be used in combination with display values for providers that allow editing model data. 
        /// </summary>
        public static readonly string AllowEditingOptionsYes = "AllowEditingOptions_Yes";

        /// <summary>
        /// Key that references a "No" string to be used in combination with display values for providers that allow editing model data. 
        /// </summary>
        public static readonly string AllowEditingOptionsNo = "AllowEditingOptions_No";
    }
}
