// Stand-in for the host's code-analysis mark of a value that is never null (Bentley.Exceptions.CodeAnalysis.Annotations.NotNullAttribute).
namespace Bentley.Exceptions.CodeAnalysis.Annotations
{
    [System.AttributeUsage(System.AttributeTargets.All)]
    public sealed class NotNullAttribute : System.Attribute
    {
    }
}
