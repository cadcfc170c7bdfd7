/*
 * Reads item-type data from the active MicroStation design file and model: item type libraries,
 * the item types in a named library, the PayItemNumber defaults of one item type, the EC schema
 * names of the active model, and the instances of a schema's classes. Instance lookup runs as a
 * chain: a schema name is cut at its first dot, the schema is located in the active model's scope,
 * its classes form an ECQuery, and FindInstances runs that query over the active model ref. Each
 * call reads whichever file or model is active when it runs, and the class keeps no state between
 * calls.
 */
namespace PELTELIN.CADD.Bentley.Connect
{
    using System.Collections.Generic;
    using System.Linq;
    using global::Bentley.DgnPlatformNET.DgnEC;
    using global::Bentley.DgnPlatformNET;
    using global::Bentley.ECObjects.Instance;
    using global::Bentley.ECObjects.Schema;
    using global::Bentley.MstnPlatformNET;
    using global::Bentley.EC.Persistence.Query;
    using global::Bentley.EC.Persistence.Operators;
    using System;

    public class ItemTypes
    {
        public static List<ItemTypeLibrary> GetItemTypeLibraries()
        {
            // Collects the libraries stored in the active design file into a new list owned by the
            // caller.
            var foundIttLibs = ItemTypeLibrary.PopulateListFromFile(Session.Instance.GetActiveDgnFile()).ToList();

            return foundIttLibs;
        }

        public static List<ItemType> GetItemTypes(string itemTypeLibraryName)
        {
            var foundItemTypes = new List<ItemType>();

            var itemTypeLibrary = ItemTypeLibrary.FindByName(itemTypeLibraryName, Session.Instance.GetActiveDgnFile());
            // Copies each item type of the named library into a new list, in the order the library
            // enumerates them.
            foreach(var interval in itemTypeLibrary.ItemTypes)
            {
                foundItemTypes.Add(interval);
            }

            return foundItemTypes;
        }

        public static List<string> GetItemTypePayItems(string itemTypeLibraryName, string itemTypeName)
        {
            var foundItemTypePayItems = new List<string>();

            var itemTypeLibrary = ItemTypeLibrary.FindByName(itemTypeLibraryName, Session.Instance.GetActiveDgnFile());
            var itemType = itemTypeLibrary.GetItemTypeByName(itemTypeName);

            // Enumerating an item type yields its properties, and each property named exactly
            // PayItemNumber adds one entry.
            foreach (var custTypeLibraryComponent in itemType)
            {
                if (custTypeLibraryComponent.Name == "PayItemNumber")
                {
                    if (custTypeLibraryComponent.DefaultValue != null)
                    {
                        foundItemTypePayItems.Add(custTypeLibraryComponent.DefaultValue.ToString());
                    }
                    else
                    {
                        // A PayItemNumber property without a default still adds an entry, so the
                        // list can mix real numbers with this message text.
                        foundItemTypePayItems.Add($"Missing PayItem Number for Item Type \"{itemType.Name}\".");
                    }
                }
            }

            return foundItemTypePayItems;
        }

        public static List<string> GetSchemasNamesForModel()
        {
            var schemaNames = new List<string>();

            var dgnECManager = global::Bentley.DgnPlatformNET.DgnEC.DgnECManager.Manager;
            // Only the active model is searched, because ReferencedModelScopeOption.None leaves
            // out referenced models; the result replaces the empty list created above.
            schemaNames = (List<string>)(object)dgnECManager.DiscoverSchemasForModel(Session.Instance.GetActiveDgnModel(), ReferencedModelScopeOption.None, false);

            return schemaNames;
        }

        public static List<string> GetCustomSchemasNamesForModel()
        {
            var schemaNames = new List<string>();
            
            var allSchemaNames = GetSchemasNamesForModel();
            foreach(var schemaName in allSchemaNames)
            {
                // The prefix match is case-sensitive, so DgnCustomItemTypes_Pipes is kept and
                // dgncustomitemtypes_Pipes is not.
                if (schemaName.StartsWith("DgnCustomItemTypes_"))
                    schemaNames.Add(schemaName);
            }

            return schemaNames;
        }

        public static List<IDgnECInstance> GetItemTypeInstances(string schemaName, bool includeReferrences)
        {
            // An unknown schema gives an empty class array, which is still passed on to the query.
            var searchClasses = GetSearchClasses(schemaName);

            var itemTypeInstances = GetItemTypeInstances(searchClasses, schemaName, includeReferrences);

            return itemTypeInstances.ToList();
        }

        public static IQueryable<IDgnECInstance> GetItemTypeInstances(IECClass[] classes, string schemaName, bool includeReferences)
        {           
            // Build query
            ECQuery query = new ECQuery(classes);
            // The query returns all properties of the matched classes rather than a chosen subset.
            query.SelectClause.SelectAllProperties = true;

            // Find all instances
            DgnECManager dgnECManager = global::Bentley.DgnPlatformNET.DgnEC.DgnECManager.Manager;
            DgnModelRef activeModel = Session.Instance.GetActiveDgnModelRef();

            // includeReferences decides whether reference attachments are searched, and
            // SearchPublicChildren extends the search to public children.
            var scopeOptions = new FindInstancesScopeOption(global::Bentley.DgnPlatformNET.DgnEC.DgnECHostType.All, includeReferences);
            scopeOptions.SearchPublicChildren = true;
            FindInstancesScope scope = FindInstancesScope.CreateScope(activeModel, scopeOptions);
            DgnECInstanceCollection foundInstances = dgnECManager.FindInstances(scope, query);

            return foundInstances.AsQueryable();
        }

        public static IECClass[] GetSearchClasses(string schemaName)
        {
            var classes = new List<IECClass>();

            var schema = GetItemTypeSchema(schemaName);
            // An unresolved schema gives an empty array instead of null, so callers can enumerate
            // the result directly.
            if (schema == null) return classes.ToArray();

            foreach (var ecClass in schema.GetClasses())
            {
                classes.Add(ecClass);
            }

            return classes.ToArray();
        }

        public static IECSchema GetItemTypeSchema(string schemaName)
        {
            // Version suffixes are dropped first, so MySchema.01.00 is looked up as MySchema.
            var searchName = GetInternalSchemaName(schemaName);

            bool includeUnloaded = true;

            var activeModel = Session.Instance.GetActiveDgnModelRef();
            // The true flag fills the same constructor argument that GetItemTypeInstances fills
            // with includeReferences.
            var scopeOptions = new FindInstancesScopeOption(global::Bentley.DgnPlatformNET.DgnEC.DgnECHostType.All, includeUnloaded);
            FindInstancesScope scope = FindInstancesScope.CreateScope(activeModel, scopeOptions);
            // Looks the schema up by its bare name with LatestCompatible matching;
            // GetSearchClasses treats a null result as no schema.
            var foundSchema = DgnECManager.Manager.LocateSchemaInScope(scope, searchName, 1, 0, global::Bentley.ECObjects.Schema.SchemaMatchType.LatestCompatible);

            return foundSchema;
        }

        public static string GetInternalSchemaName(string name)
        {
            int index = name.IndexOf(".");
            // A name without a dot, including an empty string, comes back unchanged.
            if (index < 0) return name;
            // For MySchema.01.00 the first dot is at index 8, so cleanPath is .01.00; because the
            // tail starts at the first dot it occurs once, and Replace leaves just the text before
            // that dot.
            string cleanPath = name.Substring(index);

            name = name.Replace(cleanPath, string.Empty);
            return name;
        }
    }
}
