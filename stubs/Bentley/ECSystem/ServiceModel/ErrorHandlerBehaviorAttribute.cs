// Stand-in for the host's service error-handling behaviour mark (Bentley.ECSystem.ServiceModel.ErrorHandlerBehaviorAttribute).
namespace Bentley.ECSystem.ServiceModel
{
    [System.AttributeUsage(System.AttributeTargets.Class)]
    public sealed class ErrorHandlerBehaviorAttribute : System.Attribute
    {
    }
}
