// Stand-in for the host's namespace Bentley.EC.Controls, which 007_BentleyRalmeNoFormatting imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.EC.Controls
{
    internal static class NamespaceHolder
    {
    }
}
