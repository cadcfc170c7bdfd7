// Stand-in for the host's symbol of the instance an expression is evaluated for (Bentley.ECObjects.Expressions), for
// 019's expression functions: the evaluation context holds it under its name ("this"); the functions read the instance.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Expressions
{
    public class InstanceSymbol : Symbol
    {
        public const string ThisName = "this";

        public InstanceSymbol(string name, IECInstance instance)
            : base(name)
        {
            Instance = instance;
        }

        public IECInstance Instance { get; }
    }
}
