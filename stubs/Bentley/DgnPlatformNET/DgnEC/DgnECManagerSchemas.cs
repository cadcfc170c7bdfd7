// Stand-in for the host's DgnECManager.ObtainDgnECRelationshipEnabler and UpdateSchema (216_Signals adds its
// signal-to-label relationship class to its item type schema): a relationship writer for the class; a schema replacing
// the file's schema of its name (Success), as the schemas of a file are kept (Bentley.Host.DesignSchemas).
using Bentley.ECObjects.Schema;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public static class DgnECManagerSchemas
    {
        extension(DgnECManager manager)
        {
            public DgnECRelationshipEnabler ObtainDgnECRelationshipEnabler(DgnFile file, IECRelationshipClass relationshipClass)
            {
                return relationshipClass == null ? null : new DgnECRelationshipEnabler(relationshipClass);
            }

            public StatusInt UpdateSchema(IECSchema schema, DgnFile file, IECSchemaLocater locater)
            {
                if (schema == null || file == null || file.Data == null)
                    return StatusInt.Error;
                var schemas = DesignSchemas.Of(file.Data);
                schemas.RemoveAll(s => s.Name == schema.Name);
                schemas.Add(schema);
                return StatusInt.Success;
            }
        }
    }
}
