// Stand-in for the host's expression symbol (Bentley.ECObjects.Expressions.Symbol), for 019's symbol providers: a
// named entry of an expression context.
namespace Bentley.ECObjects.Expressions
{
    public abstract class Symbol
    {
        protected Symbol(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
