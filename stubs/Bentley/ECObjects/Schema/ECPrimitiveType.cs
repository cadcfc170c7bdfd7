// Stand-in for the host's EC primitive types (double, int, boolean, string) that Bentley.ECObjects.ECObjects hands out.
namespace Bentley.ECObjects.Schema
{
    public sealed class ECPrimitiveType : IECType, IECPrimitiveType
    {
        internal ECPrimitiveType(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public override string ToString()
        {
            return Name;
        }
    }
}
