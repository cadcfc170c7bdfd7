// Stand-in for the host's EC data manager (Bentley.DgnPlatformNET.DgnEC.DgnECManager): schemas and instances of a file,
// the item types on an element, a model's and a file's own properties; members are added as parts call them.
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

        /// <summary>The instances of the item types whose values the element holds (item types of its file's written
        /// libraries).</summary>
        public DgnECInstanceCollection GetElementProperties(Elements.Element element, ECQueryProcessFlags flags)
        {
            Bentley.Host.ElementData data = element.Data;
            Bentley.Host.DesignData design = data.Model == null ? null : data.Model.Design;
            System.Collections.Generic.List<IDgnECInstance> found = new System.Collections.Generic.List<IDgnECInstance>();
            if (design != null)
                foreach (ItemTypeLibrary library in ItemTypeLibrary.WrittenTo(design))
                    foreach (ItemType itemType in library.ItemTypes)
                        if (System.Linq.Enumerable.Any(itemType.Properties, p => data.Values.ContainsKey(itemType.Name + "." + p.Name)))
                            found.Add(new CustomItemInstance(element, itemType));
            return new DgnECInstanceCollection(found);
        }

        /// <summary>The model's own properties: one instance.</summary>
        public DgnECInstanceCollection GetModelProperties(DgnModel model, ECQueryProcessFlags flags)
        {
            Bentley.Host.ModelData data = model.Data;
            return new DgnECInstanceCollection(new IDgnECInstance[] { new Bentley.Host.EC.HostDgnECInstance("ModelProperties", new[] {
                Pair("Name", data.Name), Pair("Description", data.Description), Pair("Type", data.Type),
                Pair("Is3D", data.Is3D.ToString()), Pair("AnnotationScale", data.AnnotationScale.ToString(System.Globalization.CultureInfo.InvariantCulture)) }) });
        }

        /// <summary>The file's own properties: one instance.</summary>
        public DgnECInstanceCollection GetFileProperties(DgnFile file, ECQueryProcessFlags flags)
        {
            Bentley.Host.DesignData data = file.Data;
            return new DgnECInstanceCollection(new IDgnECInstance[] { new Bentley.Host.EC.HostDgnECInstance("FileProperties", new[] {
                Pair("Author", data.Author), Pair("Editor", data.Editor), Pair("LastSavedBy", data.LastSavedBy),
                Pair("RevisionNumber", data.RevisionNumber), Pair("Format", data.Format),
                Pair("DateCreated", data.DateCreated.ToString("s")), Pair("DateLastSaved", data.DateLastSaved.ToString("s")) }) });
        }

        private static System.Collections.Generic.KeyValuePair<string, string> Pair(string name, string value)
        {
            return new System.Collections.Generic.KeyValuePair<string, string>(name, value);
        }

        /// <summary>The instances of the query's classes held in the scope's file, with the item-type instances of those
        /// classes on the elements of the scope's model.</summary>
        public DgnECInstanceCollection FindInstances(FindInstancesScope scope, Bentley.EC.Persistence.Query.ECQuery query)
        {
            Bentley.Host.ModelData model = scope.ModelRef.RefData;
            System.Collections.Generic.List<IDgnECInstance> found = System.Linq.Enumerable.ToList(System.Linq.Enumerable.Where(
                Bentley.Host.DesignSchemas.InstancesOf(model.Design), i => System.Linq.Enumerable.Contains(query.SearchClasses, i.ClassDefinition)));
            foreach (ItemTypeLibrary library in ItemTypeLibrary.WrittenTo(model.Design))
                foreach (ItemType itemType in library.ItemTypes)
                    if (itemType.EcClass != null && System.Linq.Enumerable.Contains(query.SearchClasses, itemType.EcClass))
                        foreach (Bentley.Host.ElementData element in model.Elements)
                            if (System.Linq.Enumerable.Any(itemType.Properties, p => element.Values.ContainsKey(itemType.Name + "." + p.Name)))
                                found.Add(new CustomItemInstance(Elements.Element.FromData(element), itemType));
            return new DgnECInstanceCollection(found);
        }
    }
}
