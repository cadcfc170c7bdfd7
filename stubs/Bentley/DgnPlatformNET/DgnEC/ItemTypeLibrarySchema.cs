// Stand-in for the host's ItemTypeLibrary.ECSchema and ItemType.ECClass (216_Signals reads and extends them): the schema
// the written library keeps among its file's schemas and the item type's class in it (null before the library is written).
using System.Linq;
using Bentley.ECObjects.Schema;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public static class ItemTypeLibrarySchema
    {
        extension(ItemTypeLibrary library)
        {
            public IECSchema ECSchema
            {
                get
                {
                    DesignData design = library.File?.Data;
                    return design == null ? null : DesignSchemas.Of(design).FirstOrDefault(s => s.Name == library.SchemaName);
                }
            }
        }

        extension(ItemType itemType)
        {
            public IECClass ECClass
            {
                get { return itemType.EcClass; }
            }
        }
    }
}
