// Stand-in for the host's key name of a named-value accessor (Bentley.Collections.KeyNameAttribute): the name its value
// is kept under instead of the accessor's type name.
namespace Bentley.Collections
{
    [System.AttributeUsage(System.AttributeTargets.Class, Inherited = false)]
    public sealed class KeyNameAttribute : System.Attribute
    {
        public KeyNameAttribute(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
