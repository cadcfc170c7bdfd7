// Stand-in for the host's EC schema contract Bentley.ECObjects.Schema.IECCustomAttributeContainer: the parts implement it but call none of
// its members through it, so it holds none.
namespace Bentley.ECObjects.Schema
{
    public interface IECCustomAttributeContainer
    {
    }
}
