// Stand-in for the host's primitive value type contract (Bentley.ECObjects.Schema.IECPrimitiveType): a type whose values
// are single values (not structs or arrays).
namespace Bentley.ECObjects.Schema
{
    public interface IECPrimitiveType : IECType
    {
    }
}
