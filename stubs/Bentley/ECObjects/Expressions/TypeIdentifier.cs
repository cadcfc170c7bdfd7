// Stand-in for the host's identifier of the type declaring expression methods (Bentley.ECObjects.Expressions.TypeIdentifier),
// for 019's symbol providers (the method symbols take it; nothing reads the type, see MethodSymbol).
using System;

namespace Bentley.ECObjects.Expressions
{
    public class TypeIdentifier
    {
        public TypeIdentifier(Type type)
        {
        }
    }
}
