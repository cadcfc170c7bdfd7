// Stand-in for the host's logging namespace Bentley.Logging.LoggingServices, which 014 imports but whose members it does
// not call: only the namespace is stood in for.
namespace Bentley.Logging.LoggingServices
{
    internal static class NamespaceHolder
    {
    }
}
