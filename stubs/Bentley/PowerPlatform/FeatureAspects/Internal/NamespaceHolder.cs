// Stand-in for the host's namespace Bentley.PowerPlatform.FeatureAspects.Internal, which 017_BentleyRalmeNoObjects imports but whose members it does not
// call: only the namespace is stood in for.
namespace Bentley.PowerPlatform.FeatureAspects.Internal
{
    internal static class NamespaceHolder
    {
    }
}
