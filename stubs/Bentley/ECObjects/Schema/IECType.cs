// Stand-in for the host's EC value type (Bentley.ECObjects.Schema.IECType).
namespace Bentley.ECObjects.Schema
{
    public interface IECType
    {
        string Name { get; }
    }
}
