// Stand-in for the host's array property (Bentley.ECObjects.Schema.ECArrayProperty): a list of values of one type (a
// primitive type, or a class for an array of structs).
namespace Bentley.ECObjects.Schema
{
    public class ECArrayProperty : ECProperty
    {
        public ECArrayProperty(string name, IECType elementType)
            : base(name, elementType)
        {
        }
    }
}
