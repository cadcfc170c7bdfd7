/*
 * Loads the newest installed version of a property-extension schema from the model schema folder,
 * caches it by its short name, and moves instances of older minor versions onto that schema.
 * GetCurrentSchema is the one path to a schema. GetECInstance builds blank instances from it.
 * GetECInstanceOfCurrentSchema compares an instance's schema minor version against it and, when
 * the instance is older, builds a new instance and copies the property values across.
 */
using Bentley.Exceptions;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.XML;
using System;
using System.Collections.Generic;
using System.IO;
using Bentley.Logging;

namespace Bentley.RalmeNo.Objects
{
    public class ECPropertyExtensionManager
    {
        #region singleton
        static ECPropertyExtensionManager s_instance;
        public static ECPropertyExtensionManager Instance
        {
            get
            {
                if (s_instance == null)
                {
                    s_instance = new ECPropertyExtensionManager();
                }
                return s_instance;
            }
        }
        #endregion

        /// <summary>
        /// Maps the schema name without SCHEMA_PREFIX to its deserialized schema; each name is
        /// filled once and the map is never cleared.
        /// </summary>
        IDictionary<string, IECSchema> m_staticSchemas = new Dictionary<string, IECSchema>();
        public const string SCHEMA_PREFIX = "CifPropertyExtension_";
        IECSchema GetCurrentSchema(string schemaName)
        {
            IECSchema schema = null;
            if (!m_staticSchemas.TryGetValue(schemaName, out schema))
            {
                string name = ECPropertyExtensionManager.SCHEMA_PREFIX + schemaName;
                    
                string schemaPath = ECHelpers.GetECSChemasModelPath();

                int i = 0;
                string schemaFile = String.Empty;
                // Probes major version 1 with minor versions 0 to 99 and stops at the first
                // missing file, keeping the previous minor. For example, if minors 0, 1 and 2
                // exist but 3 does not, minor 2 is loaded; if all 100 exist, the loop ends holding
                // minor 99.
                for (; i < 100; i++)
                { 
                    schemaFile = Path.Combine(schemaPath, string.Format("{0}.ecschema.xml", ECObjects.ECObjects.FormatFullSchemaName(name, 1, i)));
                    if (!File.Exists(schemaFile))
                    { 
                        schemaFile = Path.Combine(schemaPath, string.Format("{0}.ecschema.xml", ECObjects.ECObjects.FormatFullSchemaName(name, 1, i - 1)));
                        break;
                    }
                }
                using (FileStream stream = new FileStream(schemaFile, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    using (var xmlReader = new ECSchemaXmlStreamReader(stream))
                    {
                        schema = xmlReader.Deserialize();
                        m_staticSchemas.Add(schemaName, schema);
                    }
                }
            }
            return schema;
        }

        public IECInstance GetECInstance(string schemaName, string className)
        {
            return GetCurrentSchema(schemaName).GetClass(className).CreateInstance() as IECInstance;
        }
        static void CopyPropertyValues(IECInstance target, IECInstance source)
        {
            foreach (var value in source)
            {

                // A source value is skipped when its access string has no matching property in the
                // target class or the target has no value there.
                var prop = ECClassHelper.FindProperty(target.ClassDefinition, value.AccessString);
                if (prop != null)
                {
                    var propertyValue = target[value.AccessString];
                    if (propertyValue != null)
                        PropertyExtension.CopyValue(value, propertyValue);
                }
            }
        }

        public IECInstance GetECInstanceOfCurrentSchema(IECInstance inst)
        {
            // Expects the schema name to start with SCHEMA_PREFIX, so CifPropertyExtension_Road
            // becomes Road, the key used by GetCurrentSchema.
            string extensionSchemaName = inst.ClassDefinition.Schema.Name.Substring(SCHEMA_PREFIX.Length);
            IECSchema schema = GetCurrentSchema(extensionSchemaName);
            // Instances already at or above the loaded minor version are returned unchanged; only
            // older ones are rebuilt.
            if (inst.ClassDefinition.Schema.VersionMinor < schema.VersionMinor)
            {
                IECInstance newInst = GetECInstance(extensionSchemaName, inst.ClassDefinition.Name);
                ModelLightweightClass.CopyPropertyValues(newInst, inst);
                inst = newInst;
            }
            return inst;
        }
    }
}
