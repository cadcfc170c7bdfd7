// Stand-in for the host's array type of an element type (Bentley.ECObjects.Schema.ECArrayType).
namespace Bentley.ECObjects.Schema
{
    public class ECArrayType : IECArrayType
    {
        public ECArrayType(IECType elementType)
        {
            ElementType = elementType;
        }

        public IECType ElementType { get; }

        public string Name
        {
            get { return (ElementType == null ? "" : ElementType.Name) + "[]"; }
        }
    }
}
