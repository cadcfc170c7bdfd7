// Stand-in for the host's mark of a policy assertion property (Bentley.ECSystem.ECPolicyAssertionAttribute).
namespace Bentley.ECSystem
{
    [System.AttributeUsage(System.AttributeTargets.Property)]
    public sealed class ECPolicyAssertionAttribute : System.Attribute
    {
    }
}
