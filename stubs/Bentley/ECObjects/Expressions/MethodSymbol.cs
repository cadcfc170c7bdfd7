// Stand-in for the host's method symbols (Bentley.ECObjects.Expressions.MethodSymbol and its static-method kinds), for
// 019's symbol providers: a named symbol calling a static method of a type; the context kind passes the expression
// context first, the symbol-info kind also carries the EC property it stands for.
using System.Reflection;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Expressions
{
    public abstract class MethodSymbol : Symbol
    {
        protected MethodSymbol(string name, TypeIdentifier declaringType, string methodName)
            : base(name)
        {
            DeclaringType = declaringType;
            MethodName = methodName;
        }

        public TypeIdentifier DeclaringType { get; }

        public string MethodName { get; }

        /// <summary>The public static method the symbol calls; null when the type has none of that name.</summary>
        public MethodInfo Method
        {
            get { return DeclaringType?.Type?.GetMethod(MethodName, BindingFlags.Public | BindingFlags.Static); }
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
            Property = property;
        }

        public IECProperty Property { get; }
    }
}
