// Stand-in for the host's name and version read from a schema file's name (Bentley.ECObjects.Schema.SchemaFileInfo).
namespace Bentley.ECObjects.Schema
{
    public class SchemaFileInfo
    {
        public SchemaFileInfo(string schemaName, int versionMajor, int versionMinor)
        {
            SchemaName = schemaName;
            VersionMajor = versionMajor;
            VersionMinor = versionMinor;
        }

        public string SchemaName { get; }
        public int VersionMajor { get; }
        public int VersionMinor { get; }
    }
}
