/*
 * Keeps one process-wide cache that hands out a single ECSchemaAnalyzer for each distinct ordered
 * set of schemas. Callers passing the same schemas share one analyzer until Reset empties the
 * cache.
 */
using Bentley.ECObjects.Schema;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
{
    internal class ClassMapperAnalyzerManager
    {
        #region singleton
        static ClassMapperAnalyzerManager s_instance;

        private ClassMapperAnalyzerManager()
        {
        }
        public static ClassMapperAnalyzerManager Instance
        {
            get
            {
                if (s_instance == null)
                {
                    s_instance = new ClassMapperAnalyzerManager();
                }
                return s_instance;
            }
        }
        #endregion

        /// <summary>
        /// Drops every cached analyzer, so the next GetECSchemaAnalyzer call builds a fresh one.
        /// </summary>
        internal void Reset()
        {
            m_schemas.Clear();
        }
        public ECSchemaAnalyzer GetECSchemaAnalyzer(ModelLightweightSchema[] schemas)
        {
            // The key joins each schema's FullName followed by "::", so order matters: [A, B] and
            // [B, A] get separate analyzers, and an empty array gives the empty key.
            string key = "";
            foreach (var schema in schemas)
                key += schema.FullName + "::";

            SchemasInfo info = null;

            if (!m_schemas.TryGetValue(key, out info))
            {
                info = new SchemasInfo();
                m_schemas.Add(key, info);
            }

            if (info.m_schemaAnalyzer == null)
                info.m_schemaAnalyzer = new ECSchemaAnalyzer(schemas);
            
            return info.m_schemaAnalyzer;
        }

        internal class SchemasInfo
        {
            public SchemasInfo() { }
            public ECSchemaAnalyzer m_schemaAnalyzer;
        }
        IDictionary<string, SchemasInfo> m_schemas = new Dictionary<string, SchemasInfo>();
    }
}
