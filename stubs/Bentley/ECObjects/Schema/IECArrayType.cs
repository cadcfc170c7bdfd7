// Stand-in for the host's array type contract (Bentley.ECObjects.Schema.IECArrayType): the type of its elements.
namespace Bentley.ECObjects.Schema
{
    public interface IECArrayType : IECType
    {
        IECType ElementType { get; }
    }
}
