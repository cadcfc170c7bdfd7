// Stand-in for the host's EC data manager (Bentley.DgnPlatformNET.DgnEC.DgnECManager). The parts so far only import the
// namespace; members are added as parts call them.
namespace Bentley.DgnPlatformNET.DgnEC
{
    public sealed class DgnECManager
    {
        private DgnECManager() { }

        public static DgnECManager Manager { get; } = new DgnECManager();

        /// <summary>The full names (Name.MM.mm) of the schemas the model's file holds.</summary>
        public System.Collections.Generic.IList<string> DiscoverSchemasForModel(DgnModel model, ReferencedModelScopeOption scope, bool includeSupplementalSchemas)
        {
            return System.Linq.Enumerable.ToList(System.Linq.Enumerable.Select(Bentley.Host.DesignSchemas.Of(model.Data.Design), Bentley.Host.DesignSchemas.FullName));
        }

        /// <summary>The schema of that name in the scope's file: the exact version, or for LatestCompatible the newest of
        /// that major version at or above the minor; null when none.</summary>
        public Bentley.ECObjects.Schema.IECSchema LocateSchemaInScope(FindInstancesScope scope, string schemaName, int versionMajor, int versionMinor, Bentley.ECObjects.Schema.SchemaMatchType matchType)
        {
            System.Collections.Generic.IEnumerable<Bentley.ECObjects.Schema.IECSchema> named = System.Linq.Enumerable.Where(
                Bentley.Host.DesignSchemas.Of(scope.ModelRef.RefData.Design), s => s.Name == schemaName);
            if (matchType == Bentley.ECObjects.Schema.SchemaMatchType.LatestCompatible)
                return System.Linq.Enumerable.FirstOrDefault(System.Linq.Enumerable.OrderByDescending(
                    System.Linq.Enumerable.Where(named, s => s.VersionMajor == versionMajor && s.VersionMinor >= versionMinor), s => s.VersionMinor));
            return System.Linq.Enumerable.FirstOrDefault(named, s => s.VersionMajor == versionMajor && s.VersionMinor == versionMinor);
        }

        /// <summary>The instances of the query's classes held in the scope's file.</summary>
        public DgnECInstanceCollection FindInstances(FindInstancesScope scope, Bentley.EC.Persistence.Query.ECQuery query)
        {
            return new DgnECInstanceCollection(System.Linq.Enumerable.Where(Bentley.Host.DesignSchemas.InstancesOf(scope.ModelRef.RefData.Design),
                i => System.Linq.Enumerable.Contains(query.SearchClasses, i.ClassDefinition)));
        }
    }
}
