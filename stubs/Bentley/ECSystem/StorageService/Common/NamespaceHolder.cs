// Stand-in for the host's storage service namespace (Bentley.ECSystem.StorageService.Common), which the parts import but
// whose members they do not call: only the namespace is stood in for.
namespace Bentley.ECSystem.StorageService.Common
{
    internal static class NamespaceHolder
    {
    }
}
