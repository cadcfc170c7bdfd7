/*
 * Keeps one process-wide registry of relationship-info classes in two places: a private "RelInfo"
 * schema holding legacy class definitions looked up by class name, and a list of caller schemas
 * holding current definitions. The AddClass methods register a class on both sides and return a
 * ModelRelationshipInfoClassHandle that pairs the two definitions. GetClassOld and GetClassNew
 * resolve names against each side. Building the singleton also registers a locator, so ECObjects
 * schema lookups for the name "RelInfo" resolve to the private schema.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Graphics;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Objects
    {
    internal class SchemaList
        {
        /// <summary>
        /// Created on the first GetInstance call. The constructor also sets the static
        /// m_relInfoSchema, so that field stays unset until the singleton exists.
        /// </summary>
        private static SchemaList s_instance;
        private SchemaList ()
            {
            m_relInfoSchema = new ECSchema ("RelInfo", 0, 0, "");
            ECObjects.ECObjects.AddSchemaLocater (new SchemaLocator ());
            }
        private IList<IECSchema> m_schemas = new List<IECSchema>();
        private static IECSchema m_relInfoSchema;
        private IDictionary<string, string> m_classExtensions = new Dictionary<string, string>();
        public static SchemaList GetInstance ()
            {
            if (s_instance == null)
                s_instance = new SchemaList();

            return s_instance;
            }
        public ModelRelationshipInfoClassHandle AddClass<T> (IECSchema schema, Func<T> factoryMethod = null) where T : class, IModelRelationshipInfoHolder
            {
            // Base classes are found by the name of T's CLR base type, separately in the legacy
            // and current schemas. A derived holder therefore inherits from its base's class on
            // each side only when the base was registered first.
            Type enumType = typeof (T).BaseType;
            var baseClass = GetClassOld (enumType.Name) as BaseModelRelationshipInfoECClass;
            ModelRelationshipInfoECClass<T> clrRelClass;
            if (baseClass != null)
                clrRelClass = new ModelRelationshipInfoECClass<T> (factoryMethod, baseClass);
            else
                clrRelClass = new ModelRelationshipInfoECClass<T> (factoryMethod);
            m_relInfoSchema.AddClass (clrRelClass);

            // A schema is listed once, however many classes are added to it; GetClassNew searches
            // listed schemas in the order they were first added and returns the first match.
            if (!m_schemas.Contains (schema))
                m_schemas.Add (schema);

            baseClass = GetClassNew (enumType.Name) as BaseModelRelationshipInfoECClass;

            ModelRelationshipInfoECClass<T> ecRelClass;

            if (baseClass != null)
                ecRelClass = new ModelRelationshipInfoECClass<T> (factoryMethod, baseClass);
            else
                ecRelClass = new ModelRelationshipInfoECClass<T> (factoryMethod);
            schema.AddClass (ecRelClass);

            return new ModelRelationshipInfoClassHandle (clrRelClass, ecRelClass);
            }
        public ModelRelationshipInfoClassHandle AddClass (string nameModifier, IECRelationshipClass relClass)
            {
            ECClass legacyRelClass = new ECClass (relClass.Name);
            m_relInfoSchema.AddClass (legacyRelClass);

            ECClass ecRelClass = null;

            // Without a nameModifier only the legacy class is created, and the handle's current
            // class is null.
            if (nameModifier != null)
                {
                if (!m_schemas.Contains (relClass.Schema))
                    m_schemas.Add (relClass.Schema);

                ecRelClass = new ECClass (relClass.Name + "_" + nameModifier);
                relClass.Schema.AddClass (ecRelClass);

                // Keyed "SchemaName:ClassName"; for a repeated key the first modifier is kept and
                // later ones are ignored.
                if (!m_classExtensions.ContainsKey (relClass.Schema.Name + ":" + relClass.Name))
                    m_classExtensions.Add (relClass.Schema.Name + ":" + relClass.Name, nameModifier);
                }

            return new ModelRelationshipInfoClassHandle (legacyRelClass, ecRelClass);
            }
        public IECClass GetClassNew (string name)
            {
            foreach (var schema in m_schemas)
                {
                var ecClass = schema.GetClass (name);
                if (ecClass != null)
                    return ecClass;
                }
            return null;
            }
        public IECClass GetClassOld (string name)
            {
            return m_relInfoSchema.GetClass (name);
            }
        /// <summary>
        /// A class registered with a modifier resolves to its extension class in its own schema;
        /// for example, Pipe with modifier "V2" yields "Pipe_V2". Other classes fall back to the
        /// legacy lookup by name.
        /// </summary>
        public IECClass GetClassOld (IECClass ecClass)
            {
            if (m_classExtensions.ContainsKey (ecClass.Schema.Name + ":" + ecClass.Name))
                {
                var extensionName = ecClass.Name + "_" + m_classExtensions[ecClass.Schema.Name + ":" + ecClass.Name];
                return ecClass.Schema.GetClass (extensionName);
                }

            return GetClassOld (ecClass.Name);
            }
        private IECSchema LocateSchema (string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context)
            {
            // Matches by schema name only; version numbers and match type are ignored.
            if (schemaName == m_relInfoSchema.Name)
                return m_relInfoSchema;

            return null;
            }
        public class SchemaLocator : IECSchemaLocater
            {
            int IECSchemaLocater.GetPriority (object context)
                {
                return 1001;
                }

            IECSchema IECSchemaLocater.LocateSchema (string schemaName, int versionMajor, int versionMinor, Bentley.ECObjects.Schema.SchemaMatchType matchType, IECSchema parentSchema, object context)
                {
                return SchemaList.GetInstance ().LocateSchema (schemaName, versionMajor, versionMinor, matchType, parentSchema, context);
                }
            }
        }
    }
