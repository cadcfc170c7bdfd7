// Stand-in for the host's locater of EC schema files in folders (Bentley.ECObjects.Schema.SearchPathSchemaFileLocater):
// a schema Name.MM.mm is looked for as Name.MM.mm.ecschema.xml in each folder; the stand-in reads no schema XML, so it
// finds the file and locates no schema.
using System.Collections.Generic;
using System.IO;

namespace Bentley.ECObjects.Schema
{
    public partial class SearchPathSchemaFileLocater : IECSchemaLocater
    {
        private readonly List<string> folders = new List<string>();

        public SearchPathSchemaFileLocater(params string[] searchPaths)
        {
            folders.AddRange(searchPaths);
        }

        public virtual int GetPriority(object context)
        {
            return 0;
        }

        public string FindSchemaFile(string schemaName, int versionMajor, int versionMinor)
        {
            string fileName = string.Format("{0}.{1:00}.{2:00}.ecschema.xml", schemaName, versionMajor, versionMinor);
            foreach (string folder in folders)
            {
                string path = Path.Combine(folder, fileName);
                if (File.Exists(path))
                    return path;
            }
            return null;
        }

        public virtual IECSchema LocateSchema(string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context)
        {
            return null;
        }
    }
}
