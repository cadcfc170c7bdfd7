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
        }

        internal CustomProperty(string name)
        {
            Name = name;
        }

        public string Name { get; }
        public TypeKind Type { get; set; }
        public object DefaultValue { get; set; }
    }
}
