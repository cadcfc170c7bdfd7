/*
 * Binds a repository connection to the lightweight schemas and relationship analysis that belong
 * to its current EC connection, and rebuilds them only when needed. Every accessor that depends on
 * schemas or the EC connection calls ValidateECConnection first; ECSession reaches it through
 * ECConnection. The check runs only when the EC connection object differs from the one cached at
 * the last check. It then locates the lightweight schemas again, and registers them with
 * ClassMapper and builds a new analyzer only if the set of schemas changed. IsReadOnly,
 * IsActiveConnection, PageSize and TransactionChangeHandlerList read their values without
 * validating.
 */
using System;
using System.Collections.Generic;
using Bentley.EC.Persistence;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.XmlSerialization;
using Bentley.ECSystem.Session;
using Bentley.ECSystem.Repository;


namespace Bentley.RalmeNo.Objects.Engine
    {
    internal class Context
        {
        /// <summary>
        /// Lightweight schemas from the last rebuild; null until a validation actually builds them.
        /// </summary>
        ModelLightweightSchema[] m_schemas;
        ECSchemaAnalyzer m_classRelation;
        RepositoryConnection m_connection;
        int m_pageSize;
        List<TransactionChangeHandlerDescriptor> m_transactionChangeHandlerList;
        /// <summary>
        /// EC connection seen at the last validation; a mismatch with
        /// m_connection.GetECConnection() triggers the schema check.
        /// </summary>
        ECSystem.Repository.RepositoryConnection m_currentConnection;

        public Context(RepositoryConnection connection, List<TransactionChangeHandlerDescriptor> transactionChangeHandlerList)
            {
            m_connection = connection;
            // Fixed at 100; PageSize exposes it with no setter.
            m_pageSize = 100;
            m_transactionChangeHandlerList = transactionChangeHandlerList;
            }

        public Boolean IsReadOnly
            {
            get { return m_connection.IsReadOnly; }
            }

        public Boolean IsActiveConnection
            {
            get { return m_connection.IsActive; }
            }

        /// <summary>
        /// Returns the cached array itself, so callers share it with this context.
        /// </summary>
        public IECSchema[] GetSchemas()
            {
            ValidateECConnection();
            return m_schemas;
            }

        /// <summary>
        /// Uses the analyzer built for the current schema set, so relations follow the latest
        /// validation.
        /// </summary>
        public IEnumerable<DirectedRelationship> GetRelations(IECClass cl)
            {
            ValidateECConnection();
            return m_classRelation.GetClassDescriptor(cl).DirectedRelationships;
            }

        public ClassMapper Mapper
            {
            get
                {
                ValidateECConnection();
                return ClassMapper.Instance;
                }
            }

        public ECSession ECSession
            {
            get
                {
                return this.ECConnection.Session;
                }
            }

        public ECSystem.Repository.RepositoryConnection ECConnection
            {
            get
                {
                ValidateECConnection();
                return m_currentConnection;
                }
            }

        public int PageSize
            {
            get
                {
                return m_pageSize;
                }
            }

        public List<TransactionChangeHandlerDescriptor> TransactionChangeHandlerList
            {
            get
                {
                return m_transactionChangeHandlerList;
                }
            }

        /// <summary>
        /// Cheap when nothing changed: a single reference comparison. Otherwise it collects every
        /// ModelLightweightSchema it can locate for the connection's schema names. A rebuild
        /// happens when there was no previous set, when a located schema was not in that set, or
        /// when the counts differ.
        /// </summary>
        void ValidateECConnection()
            {
            if (m_currentConnection != m_connection.GetECConnection())
                {
                ECSystem.Repository.RepositoryConnection ecConnection = m_connection.GetECConnection();
                ISchemaContext context = PersistenceServiceFactory.GetService().GetSchemaContext(ecConnection);

                string[] schemaNames = m_connection.GetDataConnectionInternal().ECSchemaDataBroker.GetSchemaNamesInternal();
                List<ModelLightweightSchema> schemaList = new List<ModelLightweightSchema>();

                // check if schemas are the same
                bool schemasMightBeTheSame = true;
                // A previous set is needed for any comparison; with none, schemasMightBeTheSame is
                // false and the rebuild is forced.
                List<IECSchema> schemasCheck = null;
                if (m_schemas != null)
                    {
                    schemasCheck = new List<IECSchema>(m_schemas);
                    }
                else
                    {
                    schemasMightBeTheSame = false;
                    }

                foreach (string schemaName in schemaNames)
                    {
                    string alias, shortName;

                    ECObjects.ECObjects.ParseClassName(out alias, out shortName, schemaName);
                    // The locate name is the literal prefix LW_ plus the short name, or the alias
                    // when the short name is null. For example, a short name Foo gives LW_Foo.
                    string hwSchemaName = "LW_" + (shortName ?? alias);
                    IECSchema s = ECObjects.ECObjects.LocateSchema(hwSchemaName, SchemaMatchType.Latest, null, context);
                    ModelLightweightSchema modelSchema = s as ModelLightweightSchema;
                    if (modelSchema != null)
                        {
                        schemaList.Add(modelSchema);
                        }

                    if (schemasMightBeTheSame && !schemasCheck.Contains(s))
                        {
                        schemasMightBeTheSame = false;
                        }
                    }

                // Every located schema was already in the old set, so equal counts rule out an old
                // schema that is no longer present.
                if (schemasMightBeTheSame && schemasCheck.Count != schemaList.Count)
                    {
                    schemasMightBeTheSame = false;
                    }

                // Only a changed set replaces m_schemas, registers it with ClassMapper and gets a
                // new analyzer; otherwise the old array and analyzer stay.
                if (!schemasMightBeTheSame)
                    {
                    m_schemas = new ModelLightweightSchema[schemaList.Count];
                    schemaList.CopyTo(m_schemas);

                    ClassMapper.Instance.AddSchemas(m_schemas);
                    m_classRelation = ClassMapperAnalyzerManager.Instance.GetECSchemaAnalyzer(m_schemas);
                    }

                // Cached even when the schemas were unchanged, so the next call on the same
                // connection skips the whole check.
                m_currentConnection = ecConnection;
                }
            }
        }
    }
