// Stand-in for the host's EC object library entry point (Bentley.ECObjects.ECObjects): the primitive types and the
// schema locaters it asks for schemas by name (highest priority first).
using System.Collections.Generic;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects
{
    public static class ECObjects
    {
        private static readonly List<IECSchemaLocater> locaters = new List<IECSchemaLocater>();

        public static IECType DoubleType { get; } = new ECPrimitiveType("double");
        public static IECType IntegerType { get; } = new ECPrimitiveType("int");
        public static IECType BooleanType { get; } = new ECPrimitiveType("boolean");
        public static IECType StringType { get; } = new ECPrimitiveType("string");

        private static readonly Dictionary<string, IECType> installedTypes = new Dictionary<string, IECType>();

        /// <summary>Registers a value type under its name for the schemas that name it.</summary>
        public static void AddInstalledType(string typeName, IECType type)
        {
            lock (installedTypes)
                installedTypes[typeName] = type;
        }

        /// <summary>The value type registered under the name; null when none is.</summary>
        public static IECType GetInstalledType(string typeName)
        {
            lock (installedTypes)
            {
                IECType type;
                return installedTypes.TryGetValue(typeName, out type) ? type : null;
            }
        }

        public static void AddSchemaLocater(IECSchemaLocater locater)
        {
            if (!locaters.Contains(locater))
                locaters.Add(locater);
        }

        /// <summary>The schema the registered locaters find for the name, asked highest priority first; null when none has it.</summary>
        public static IECSchema LocateSchema(string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context)
        {
            List<IECSchemaLocater> ordered = new List<IECSchemaLocater>(locaters);
            ordered.Sort((a, b) => b.GetPriority(context).CompareTo(a.GetPriority(context)));
            foreach (IECSchemaLocater locater in ordered)
            {
                IECSchema schema = locater.LocateSchema(schemaName, versionMajor, versionMinor, matchType, parentSchema, context);
                if (schema != null)
                    return schema;
            }
            return null;
        }
    }
}
