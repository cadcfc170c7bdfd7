/*
 * Keeps one shared two-way map between CLR types and typed lightweight EC classes, filled by
 * walking schemas. AddSchemas handles each schema once, first recursing into its referenced
 * schemas, then mapping every non-relationship class that has a CLR type. Lookups in either
 * direction return null when nothing is mapped, and Reset empties all state so the same schemas
 * can be added again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects.Data;
using Bentley.Logging;

namespace Bentley.RalmeNo.Objects
{
    public class ClassMapper
    {
        #region Singleton
        /// <summary>
        /// Created lazily on the first read of Instance, with no locking around the null check.
        /// </summary>
        private static ClassMapper s_instance = null;
        public static ClassMapper Instance
        {
            get
            {
                if (s_instance == null)
                    s_instance = new ClassMapper();
                return s_instance;

            }
        }

        private ClassMapper()
        {

        }
        #endregion

        #region Data
        /// <summary>
        /// Holds only the first class registered for a CLR type; later classes sharing that type
        /// are kept only in m_ecToCLR.
        /// </summary>
        private IDictionary<Type, TypedLightweightClass> m_clrToEC = new Dictionary<Type, TypedLightweightClass>();
        private IDictionary<TypedLightweightClass, Type> m_ecToCLR = new Dictionary<TypedLightweightClass, Type>();
        /// <summary>
        /// Records every schema already processed, which stops repeat work and endless recursion
        /// through references that point back to each other.
        /// </summary>
        private List<IECSchema> m_loadedSchema = new List<IECSchema>();
        #endregion
        #region Logging
        private static ILogger s_logger;
        private static ILogger Logger
        {
            get
            {
                if (s_logger == null)
                    s_logger = LoggerFactory.createLogger("Civil.Objects.ClassMapper");
                return s_logger;
            }
        }
        #endregion
        #region Schema Processing
        internal void AddSchemas(IECSchema[] schemas)
        {
            foreach (var schema in schemas)
            {
                AddSchema(schema);
            }
        }

        private void AddSchema(IECSchema schema)
        {
            if (!m_loadedSchema.Contains(schema))
            {

                ClassMapper.Logger.message(Logging.SEVERITY.DEBUG, "Adding Schema {0}", schema.Name);
                // The schema is recorded before its references are walked, so a reference cycle
                // finds it already loaded and stops.
                m_loadedSchema.Add(schema);
                foreach (var refSchema in schema.GetReferencedSchemas())
                {
                    AddSchema(refSchema);
                }
                foreach (IECClass ecClass in schema)
                {
                    // Relationship classes are skipped even if they are typed lightweight classes.
                    if (null != ecClass as IECRelationshipClass)
                        continue;
                    var typedClass = ecClass as TypedLightweightClass;
                    if (typedClass != null)
                    {
                        if (typedClass.CLRType != null)
                        {
                            if (!m_ecToCLR.ContainsKey(typedClass))
                            {
                                ClassMapper.Logger.message(Logging.SEVERITY.DEBUG, "Adding Type {0}", typedClass.CLRType.FullName);
                                // Example: classes A and B both with CLR type T give T to A, A to
                                // T and B to T, so GetECClass(T) returns A.
                                if (!m_clrToEC.ContainsKey(typedClass.CLRType))
                                    m_clrToEC.Add(typedClass.CLRType, typedClass);
                                m_ecToCLR.Add(typedClass, typedClass.CLRType);
                            }
                            else
                            {
                                ClassMapper.Logger.message(Logging.SEVERITY.DEBUG, "Duplicate Type {0}", typedClass.CLRType.FullName);
                            }
                        }
                        else
                        {
                            ClassMapper.Logger.message(Logging.SEVERITY.DEBUG, "No CLR Type");
                        }
                    }
                    else
                    {
                        ClassMapper.Logger.message(Logging.SEVERITY.DEBUG, "Not a TypedClass {0}", ecClass.Name);
                    }

                }
            }
        }
        #endregion
        #region Public Interface
        public Type GetType(ModelLightweightClass ecClass)
        {
            // On a miss TryGetValue leaves candidate null, so null is returned.
            m_ecToCLR.TryGetValue(ecClass, out Type candidate);

            return candidate;
        }

        public ModelLightweightClass GetECClass(System.Type type)
        {
            m_clrToEC.TryGetValue(type, out TypedLightweightClass candidate);
            // Returns null both when no class is mapped and when the mapped class is not a
            // ModelLightweightClass.
            return candidate as ModelLightweightClass;
        }
        #endregion
        #region Internal Interface
        internal TypedLightweightClass GetTypedLightweightClass(System.Type type)
        {
            m_clrToEC.TryGetValue(type, out TypedLightweightClass candidate);
            return candidate;
        }
        #endregion
        #region Testing Interface
        /// <summary>
        /// Clearing m_loadedSchema as well lets AddSchema process the same schemas again
        /// afterwards.
        /// </summary>
        internal void Reset()
        {
            m_clrToEC.Clear();
            m_ecToCLR.Clear();
            m_loadedSchema.Clear();
        }
        #endregion
    }
}
