namespace Bentley.TerrainModelNET.TextImportProvider
{
    /// <summary>
    /// The text-file import filter that TextDTMImportExportProvider loads from the sibling
    /// ...ImportExport.Text assembly: the wizard settings file and geometry name it shows, whether the
    /// file is read by station and offset, and the import itself.
    /// </summary>
    public interface IDTMTextFileFilter
    {
        string WizardSettingsFileName { get; set; }

        string GeometryName { get; set; }

        bool UsesStationOffset { get; }

        DTM DoImport();
    }
}
