// Stand-in for the host's custom property type as 099_BraviLia names what ItemTypeLibrary.AddCustomType gives
// (Bentley.DgnPlatformNET.DgnEC.CustomPropertyType): the library's custom (struct) type, read and set through; it
// converts to and from CustomType, which a Custom property takes.
namespace Bentley.DgnPlatformNET.DgnEC
{
    public sealed class CustomPropertyType
    {
        private readonly CustomType type;

        private CustomPropertyType(CustomType type)
        {
            this.type = type;
        }

        public static implicit operator CustomPropertyType(CustomType type)
        {
            return type == null ? null : new CustomPropertyType(type);
        }

        public static implicit operator CustomType(CustomPropertyType type)
        {
            return type?.type;
        }

        public string Name { get { return type.Name; } }

        public CustomProperty AddProperty(string name) { return type.AddProperty(name); }

        public CustomProperty GetPropertyByName(string name) { return type.GetPropertyByName(name); }
    }
}
