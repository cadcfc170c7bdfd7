// Stand-in for the host's SearchPathSchemaFileLocater(searchPath, includeSubFolders) (Bentley.ECObjects.Schema), for
// 019's presentation classes: the locater over one folder, and over its sub-folders too when asked.
using System.IO;

namespace Bentley.ECObjects.Schema
{
    public partial class SearchPathSchemaFileLocater
    {
        public SearchPathSchemaFileLocater(string searchPath, bool includeSubFolders)
            : this(includeSubFolders && Directory.Exists(searchPath) ? Directory.GetDirectories(searchPath, "*", SearchOption.AllDirectories) : new string[0])
        {
            folders.Insert(0, searchPath);
        }
    }
}
