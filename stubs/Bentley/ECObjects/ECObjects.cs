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
        public static IECType LongType { get; } = new ECPrimitiveType("long");
        public static IECType DateTimeType { get; } = new ECPrimitiveType("dateTime");
        public static IECType PointType { get; } = new ECPrimitiveType("point3d");
        public static IECType Point2dType { get; } = new ECPrimitiveType("point2d");
        public static IECType BinaryType { get; } = new ECPrimitiveType("binary");

        /// <summary>A schema's full name: Name.MM.mm.</summary>
        public static string FormatFullSchemaName(string schemaName, int versionMajor, int versionMinor)
        {
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}.{1:00}.{2:00}", schemaName, versionMajor, versionMinor);
        }

        public static string FormatFullSchemaName(IECSchema schema)
        {
            return FormatFullSchemaName(schema.Name, schema.VersionMajor, schema.VersionMinor);
        }

        /// <summary>The name and version of a schema file named Name.MM.mm.ecschema.xml (version 0.0 when it has none).</summary>
        public static SchemaFileInfo SchemaInfoFromFilePath(string path)
        {
            string name = System.IO.Path.GetFileName(path);
            const string suffix = ".ecschema.xml";
            if (name.EndsWith(suffix, System.StringComparison.OrdinalIgnoreCase))
                name = name.Substring(0, name.Length - suffix.Length);
            string[] parts = name.Split('.');
            int major, minor;
            if (parts.Length >= 3 && int.TryParse(parts[parts.Length - 2], out major) && int.TryParse(parts[parts.Length - 1], out minor))
                return new SchemaFileInfo(string.Join(".", parts, 0, parts.Length - 2), major, minor);
            return new SchemaFileInfo(name, 0, 0);
        }

        /// <summary>Splits "alias:name" (a name without alias gives a null short name).</summary>
        public static void ParseClassName(out string alias, out string shortName, string name)
        {
            int colon = name.IndexOf(':');
            if (colon < 0)
            {
                alias = name;
                shortName = null;
                return;
            }
            alias = name.Substring(0, colon);
            shortName = name.Substring(colon + 1);
        }

        public static void RemoveSchemaLocater(IECSchemaLocater locater)
        {
            locaters.Remove(locater);
        }

        /// <summary>The schema of that name in any version the locaters have.</summary>
        public static IECSchema LocateSchema(string schemaName, SchemaMatchType matchType, IECSchema parentSchema, object context)
        {
            return LocateSchema(schemaName, 0, 0, matchType, parentSchema, context);
        }

        /// <summary>The converters registered for extended types, by the extended type's name.</summary>
        public static class ExtendedTypeHelper
        {
            private static readonly Dictionary<string, System.Type> converters = new Dictionary<string, System.Type>();

            public static void RegisterTypeConverter(string extendedTypeName, System.Type converterType)
            {
                lock (converters)
                    converters[extendedTypeName] = converterType;
            }

            /// <summary>The converter registered for the extended type; null (or, when asked, an exception) when none is.</summary>
            public static System.Type LocateTypeConverter(string extendedTypeName, bool throwIfMissing)
            {
                lock (converters)
                {
                    System.Type converterType;
                    if (converters.TryGetValue(extendedTypeName, out converterType))
                        return converterType;
                }
                if (throwIfMissing)
                    throw new System.ArgumentException("No converter is registered for extended type " + extendedTypeName);
                return null;
            }

            /// <summary>A formatter of the converter registered for the extended type, when that converter is one (019); else null (or an exception, when asked).</summary>
            public static UI.IECPropertyValueFormatter LocatePropertyValueFormatter(string extendedTypeName, IECProperty property, bool throwIfMissing)
            {
                System.Type converterType = LocateTypeConverter(extendedTypeName, throwIfMissing);
                if (converterType != null && typeof(UI.IECPropertyValueFormatter).IsAssignableFrom(converterType))
                    return (UI.IECPropertyValueFormatter)System.Activator.CreateInstance(converterType);
                if (throwIfMissing)
                    throw new System.ArgumentException("The converter of extended type " + extendedTypeName + " formats no values");
                return null;
            }
        }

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

        /// <summary>The schema the registered locaters find for the name, asked highest priority first, else the standard schema of that name; null when none has it.</summary>
        public static IECSchema LocateSchema(string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context)
        {
            IECSchema contextSchema = (context as SchemaLocaterContext)?.LocateSchema(schemaName, versionMajor, versionMinor, matchType);
            if (contextSchema != null)
                return contextSchema;
            List<IECSchemaLocater> ordered = new List<IECSchemaLocater>(locaters);
            ordered.Sort((a, b) => b.GetPriority(context).CompareTo(a.GetPriority(context)));
            foreach (IECSchemaLocater locater in ordered)
            {
                IECSchema schema = locater.LocateSchema(schemaName, versionMajor, versionMinor, matchType, parentSchema, context);
                if (schema != null)
                    return schema;
            }
            return Standards.StandardSchemas.Find(schemaName);
        }
    }
}
