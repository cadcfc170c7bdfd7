// Stand-in host key-in "ecschema create <Name.MM.mm> <class> [<class> ...]": adds an EC schema with those classes to
// the active design file.
using System.Linq;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.Keyins
{
    /// <summary>
    /// Name.01.02 gives major 1 and minor 2, and the later words become classes of the schema added
    /// to the active file.
    /// </summary>
    internal static class ECSchemaKeyins
    {
        [HostKeyin("ecschema create")]
        private static void CreateSchema(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            var words = KeyinDispatcher.SplitArguments(unparsed);
            string[] parts = words.Count == 0 ? new string[0] : words[0].Split('.');
            int major, minor;
            if (parts.Length != 3 || !int.TryParse(parts[1], out major) || !int.TryParse(parts[2], out minor))
            {
                HostRuntime.Print("Usage: ecschema create <Name.MM.mm> <class> ...");
                return;
            }
            ECSchema schema = new ECSchema(parts[0], major, minor, parts[0]);
            foreach (string className in words.Skip(1))
                schema.AddClass(new ECClass(className));
            DesignSchemas.Of(HostRuntime.ActiveDesign).Add(schema);
            HostRuntime.Print("Schema created: " + DesignSchemas.FullName(schema));
        }
    }
}
