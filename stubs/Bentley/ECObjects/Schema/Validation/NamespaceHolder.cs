// Stand-in for the host's namespace Bentley.ECObjects.Schema.Validation, which 007_BentleyRalmeNoFormatting imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.ECObjects.Schema.Validation
{
    internal static class NamespaceHolder
    {
    }
}
