// Stand-in for the host's mark of the nested class that names a policy's assertions
// (Bentley.ECSystem.ECPolicyAssertionNamesAttribute): its public static string fields are the names.
namespace Bentley.ECSystem
{
    [System.AttributeUsage(System.AttributeTargets.Class)]
    public sealed class ECPolicyAssertionNamesAttribute : System.Attribute
    {
    }
}
