/*
 * Builds one in-memory base EC schema for the civil model and serves it, and the lightweight
 * schemas chained from it, through a lazily created singleton. The base schema holds a root class
 * and an embedding root relationship. Creating the singleton registers an HWSchemaLocator with
 * ECObjects. AllSchemas walks references outward from the base schema, and WriteSchema writes out
 * the heavyweight halves of any lightweight schemas found. As an IECSchemaLocater, the class
 * resolves only the base schema, by exact name and version.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Model
{
    public class CivilSchema : IECSchemaLocater
    {
        private static CivilSchema s_instance;

        public const string CUSTOMATTR_IsGeometric = "IsGeometric";

        public static int VersionMajor
        {
            get { return CifSchemaConsts.Major; }
        }

        public static int VersionMinor
        {
            get { return CifSchemaConsts.Minor; }
        }

        internal static String RootCivilSchemaNamePrefix
        {
            get { return CifSchemaConsts.RootCivilSchemaNamePrefix; }
        }

        internal static String InitialSchemaNamePrefix
        {
            get { return CifSchemaConsts.InitialSchemaNamePrefix; }
        }

        internal static String ModelSchemaNamePrefix
        {
            get { return InitialSchemaNamePrefix + "Model"; }
        }

        /// <summary>
        /// The field initializer runs before the constructor body, so the base schema exists before
        /// the locator is registered; this is why InitializeBaseSchema is static.
        /// </summary>
        private IECSchema m_baseSchema = InitializeBaseSchema();

        private CivilSchema()
        {
            Bentley.ECObjects.ECObjects.AddSchemaLocater(new HWSchemaLocator());
        }

        public static CivilSchema Instance
        {
            get
            {
                // The instance is built on first access and reused after that.
                if (s_instance == null)
                {
                    s_instance = new CivilSchema();
                }

                return s_instance;
            }
        }

        internal IECSchema BaseSchema
        {
            get { return m_baseSchema; }
        }

        private static IECSchema InitializeBaseSchema()
        {
            // The schema name is the initial prefix plus "Model", and the version comes from the
            // shared constants.
            var schema = new ECSchema(ModelSchemaNamePrefix, VersionMajor, VersionMinor, "bcm");

            // Add base civil model class.
            IECClass rootClass = new ECClass("CivilRoot");
            ((IECSchema)schema).AddClass(rootClass);

            // Add base civil model relationship class.
            var rootRelationship = new ECRelationshipClass("RelationRoot")
            {
                Strength = StrengthType.Embedding
            };

            // The relationship's source is zero-or-one CivilRoot, and its target allows zero-many
            // but names no target class here.
            rootRelationship.Source.Cardinality = new RelationshipCardinality(StandardCardinality.ZeroOne);
            rootRelationship.Source.AddClass(rootClass);

            rootRelationship.Target.Cardinality = new RelationshipCardinality(StandardCardinality.ZeroMany);

            ((IECSchema)schema).AddClass(rootRelationship);

            return schema;
        }

        private void AddSchema(List<IECSchema> schemas, IECSchema schema)
        {
            // This guard skips schemas already collected, which prevents duplicates and stops
            // recursion when references form a cycle.
            if (!schemas.Contains(schema))
            {
                schemas.Add(schema);
                var referenced = schema.GetReferencedSchemas();
                foreach (IECSchema r in referenced)
                {
                    // For example, if the initial prefix were "P", only referenced schemas whose
                    // names start with "LW_PModel" are followed.
                    if (r.Name.StartsWith("LW_" + ModelSchemaNamePrefix))
                    {
                        // Only chain in lightweight schemas that are part of this 'family'.
                        // Do not chain in older lightweight schemas.
                        AddSchema(schemas, r);
                    }
                }
            }
        }

        public IEnumerable<IECSchema> AllSchemas
        {
            get
            {
                // A fresh list is built on every access, in depth-first order with the base schema
                // first.
                var schemas = new List<IECSchema>();
                AddSchema(schemas, m_baseSchema);
                return schemas;
            }
        }

        public void WriteSchema(String filePath, Boolean formatted, Boolean wipeProductInfo = false)
        {
            foreach (var s in AllSchemas)
            {
                // Only write out writable CIF schemas (i.e. lightweight schemas)
                var cifSchema = s as ModelLightweightSchema;
                // The base schema is a plain ECSchema, so the cast leaves it out and it is never
                // written here.
                if (cifSchema != null)
                {
                    ECHelpers.WriteSchema(cifSchema.HeavyweightSchemaForExplicitClasses.Schema, filePath, formatted, wipeProductInfo);
                    // The implicit-class schema is written only when it has at least one class;
                    // the explicit one is always written.
                    if (cifSchema.HeavyweightSchemaForImplicitClasses.Schema.ClassCount > 0)
                    {
                        ECHelpers.WriteSchema(cifSchema.HeavyweightSchemaForImplicitClasses.Schema, filePath, formatted, wipeProductInfo);
                    }
                }
            }
        }

        public static Boolean IsCivilModel(IECClass ecClass)
        {
            // Both sides are cast to object so this compares references and bypasses any
            // overloaded ==.
            return ((object)ecClass == (object)EC.ECCivilModelBinder.Class);
        }

        #region IECSchemaLocater Members

        int IECSchemaLocater.GetPriority(object context)
        {
            return 1001;
        }

        IECSchema IECSchemaLocater.LocateSchema(String schemaName, Int32 versionMajor, Int32 versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context)
        {
            // A match needs the same name, major and minor version; matchType, parentSchema and
            // context are not consulted, and every other request returns null.
            if (schemaName == m_baseSchema.Name && versionMajor == m_baseSchema.VersionMajor && versionMinor == m_baseSchema.VersionMinor)
            {
                return m_baseSchema;
            }            
            return null;
        }

        #endregion

    } // Civil schema class
} // Bentley.RalmeNo.Model namespace
