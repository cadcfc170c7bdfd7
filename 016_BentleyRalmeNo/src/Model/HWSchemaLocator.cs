using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Locates the heavyweight schemas of the loaded civil schemas (the explicit and the implicit classes' schema of
    /// each domain schema the domain model loaders have built), by name and version, for the EC schema lookups.
    /// </summary>
    internal class HWSchemaLocator : IECSchemaLocater
    {
        public IECSchema LocateSchema(string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context)
        {
            foreach (IECSchema loaded in DomainModelLoader.AllLoadedSchemas)
            {
                ModelLightweightSchema civilSchema = loaded as ModelLightweightSchema;
                if (civilSchema == null)
                    continue;
                IECSchema found = Match(civilSchema.HeavyweightSchemaForExplicitClasses.Schema, schemaName, versionMajor, versionMinor)
                    ?? Match(civilSchema.HeavyweightSchemaForImplicitClasses.Schema, schemaName, versionMajor, versionMinor);
                if (found != null)
                    return found;
            }
            return null;
        }

        private static IECSchema Match(IECSchema schema, string schemaName, int versionMajor, int versionMinor)
        {
            if (schema != null && schema.Name == schemaName && schema.VersionMajor == versionMajor && schema.VersionMinor == versionMinor)
                return schema;
            return null;
        }

        public int GetPriority(object context)
        {
            return 1000;
        }
    }
}
