// Stand-in for the host's method symbols (Bentley.ECObjects.Expressions.MethodSymbol and its static-method kinds), for
// 019's symbol providers: a named symbol standing for a static method of a type (the context kind passes the expression
// context first, the symbol-info kind also stands for an EC property). The host's evaluator, which calls the method, is
// not rebuilt: nothing reads the method, so a symbol keeps only its name.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Expressions
{
    public abstract class MethodSymbol : Symbol
    {
        protected MethodSymbol(string name, TypeIdentifier declaringType, string methodName)
            : base(name)
        {
        }
    }

    public class StaticMethodWithContextSymbol : MethodSymbol
    {
        public StaticMethodWithContextSymbol(string name, TypeIdentifier declaringType, string methodName)
            : base(name, declaringType, methodName)
        {
        }
    }

    public class StaticMethodWithContextAndSymbolInfoSymbol : StaticMethodWithContextSymbol
    {
        public StaticMethodWithContextAndSymbolInfoSymbol(IECProperty property, string name, TypeIdentifier declaringType, string methodName)
            : base(name, declaringType, methodName)
        {
        }
    }
}
