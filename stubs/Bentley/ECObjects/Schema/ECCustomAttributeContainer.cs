// Stand-in for the host's base of what carries custom attributes (Bentley.ECObjects.Schema.ECCustomAttributeContainer):
// a class (the stand-in's classes derive from it) that can describe itself as text.
namespace Bentley.ECObjects.Schema
{
    public abstract class ECCustomAttributeContainer
    {
        public abstract void Dump(System.IO.TextWriter output, string linePrefix);
    }
}
