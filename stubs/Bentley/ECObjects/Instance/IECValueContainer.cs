// Stand-in for the host's EC value container (Bentley.ECObjects.Instance.IECValueContainer): what holds property values
// (an instance, a struct value or an array).
namespace Bentley.ECObjects.Instance
{
    public interface IECValueContainer
    {
    }
}
