// Stand-in for the host's namespace symbol (Bentley.ECObjects.Expressions.NamespaceSymbol), for 019's symbol providers:
// a named symbol holding a context of its own (Name.Member in expressions).
namespace Bentley.ECObjects.Expressions
{
    public class NamespaceSymbol : Symbol
    {
        public NamespaceSymbol(string name, ECContext namedContext)
            : base(name)
        {
            NamedContext = namedContext;
        }

        public ECContext NamedContext { get; }
    }
}
