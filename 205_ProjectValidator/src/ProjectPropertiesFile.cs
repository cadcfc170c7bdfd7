namespace ProjectValidator
{
    /// <summary>
    /// A ProjectProperties file found in the project (or the expected one, when none is found) and its checks.
    /// </summary>
    public class ProjectPropertiesFile
    {
        public string FileName;
        public string FullFileName;
        public bool projectPropertiesExists;
        public bool projectPropertiesExistsInMetaFolder;
        public bool correctProjectPropertiesFileName;
        public bool correctExtension;
    }
}
