// Stand-in for the host's mark of an extension class the EC system loads (Bentley.ECSystem.Extensibility.ECExtensionAttribute).
namespace Bentley.ECSystem.Extensibility
{
    [System.AttributeUsage(System.AttributeTargets.Class)]
    public sealed class ECExtensionAttribute : System.Attribute
    {
    }
}
