// Stand-in for the host's namespace Bentley.ECObjects.ECSchemaConversion, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.ECSchemaConversion
{
    internal static class NamespaceHolder
    {
    }
}
