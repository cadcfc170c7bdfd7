// Stand-in for the host's expression context (Bentley.ECObjects.Expressions.ECContext), for 019's symbol providers: the
// named symbols an expression can use, looked up by name (and, when asked, in the contexts of namespace symbols too).
using System.Collections.Generic;

namespace Bentley.ECObjects.Expressions
{
    public class ECContext
    {
        private readonly List<Symbol> symbols = new List<Symbol>();

        public void AddSymbol(Symbol symbol)
        {
            symbols.Add(symbol);
        }

        /// <summary>The symbol of that name here; with recurse, also in the contexts of the namespace symbols here.</summary>
        public Symbol Find(string name, bool recurse)
        {
            foreach (Symbol symbol in symbols)
            {
                if (symbol.Name == name)
                    return symbol;
            }
            if (recurse)
            {
                foreach (Symbol symbol in symbols)
                {
                    Symbol found = (symbol as NamespaceSymbol)?.NamedContext?.Find(name, true);
                    if (found != null)
                        return found;
                }
            }
            return null;
        }
    }
}
