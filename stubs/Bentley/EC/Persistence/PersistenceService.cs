// Stand-in for the host's EC persistence service (Bentley.EC.Persistence.PersistenceService): per repository connection,
// the schemas imported and the instances committed (kept in memory for as long as the connection lives). Its schema
// context is found by ECObjects.LocateSchema through the locater the service registers.
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem.Repository;

namespace Bentley.EC.Persistence
{
    public class PersistenceService
    {
        private sealed class Repository : ISchemaContext
        {
            public readonly List<IECSchema> ImportedSchemas = new List<IECSchema>();
            public readonly List<IECInstance> Instances = new List<IECInstance>();

            public IEnumerable<IECSchema> Schemas
            {
                get { return ImportedSchemas; }
            }
        }

        private sealed class ContextLocater : IECSchemaLocater
        {
            public int GetPriority(object context)
            {
                return context is Repository ? 1000 : -1;
            }

            public IECSchema LocateSchema(string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, object context)
            {
                Repository repository = context as Repository;
                return repository == null ? null : repository.ImportedSchemas.FirstOrDefault(s => s.Name == schemaName || s.FullName == schemaName);
            }
        }

        private readonly ConditionalWeakTable<RepositoryConnection, Repository> repositories = new ConditionalWeakTable<RepositoryConnection, Repository>();

        internal PersistenceService()
        {
            Bentley.ECObjects.ECObjects.AddSchemaLocater(new ContextLocater());
        }

        private Repository Of(RepositoryConnection connection)
        {
            return repositories.GetValue(connection, c => new Repository());
        }

        public ISchemaContext GetSchemaContext(RepositoryConnection connection)
        {
            return Of(connection);
        }

        /// <summary>The repository's schema of that name (plain or full); null when it has none.</summary>
        public IECSchema LocateSchema(RepositoryConnection connection, string schemaName, SchemaMatchType matchType)
        {
            return Of(connection).ImportedSchemas.FirstOrDefault(s => s.Name == schemaName || s.FullName == schemaName);
        }

        public void ImportSchema(RepositoryConnection connection, string pluginID, IECSchema schema)
        {
            Repository repository = Of(connection);
            repository.ImportedSchemas.RemoveAll(s => s.Name == schema.Name);
            repository.ImportedSchemas.Add(schema);
        }

        /// <summary>Applies the change set: new and modified instances are kept, deleted ones dropped.</summary>
        public void CommitChangeSet(RepositoryConnection connection, ChangeSet changeSet)
        {
            Repository repository = Of(connection);
            foreach (IECInstance instance in changeSet)
            {
                repository.Instances.Remove(instance);
                if (changeSet.GetState(instance) != ChangeSetElementState.Deleted)
                    repository.Instances.Add(instance);
            }
        }

        /// <summary>The committed instances of the class.</summary>
        public IEnumerable<IECInstance> GetInstances(RepositoryConnection connection, IECClass ecClass)
        {
            return Of(connection).Instances.Where(i => i.ClassDefinition.Is(ecClass)).ToList();
        }
    }
}
