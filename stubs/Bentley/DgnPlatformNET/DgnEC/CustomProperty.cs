// Stand-in for the host's item type property (Bentley.DgnPlatformNET.DgnEC.CustomProperty): name, kind and default value.
namespace Bentley.DgnPlatformNET.DgnEC
{
    public class CustomProperty
    {
        public enum TypeKind
        {
            String,
            Double,
            Integer,
            Boolean,
            /// <summary>A value of a custom (struct) type of the library.</summary>
            Custom,
            /// <summary>The name 216_Signals gives the same kind.</summary>
            Struct = Custom,
        }

        internal CustomProperty(string name)
        {
            Name = name;
        }

        public string Name { get; }
        public TypeKind Type { get; set; }
        public object DefaultValue { get; set; }

        /// <summary>Whether the property holds a list of values.</summary>
        public bool IsArray { get; set; }

        /// <summary>The property's place in the host's property panes (higher first).</summary>
        public int Priority { get; set; }

        /// <summary>The custom type of a Custom property.</summary>
        public CustomType CustomType { get; set; }

        /// <summary>The expression the host computes the value from (empty: none); the stand-in keeps it, computing nothing.</summary>
        public string Expression { get; private set; } = string.Empty;

        public bool SetExpression(string expression)
        {
            Expression = expression ?? string.Empty;
            return true;
        }
    }
}
