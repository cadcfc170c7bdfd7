/*
 * Holds one custom property's name, type kind and value for item-type use.
 */
using static Bentley.DgnPlatformNET.DgnEC.CustomProperty;

namespace ORDGeotechnicalTools
{
    public class ItemTypeParams
    {
        public string propertyName { get; set; }

        public TypeKind typeKind { get; set; }

        public object value { get; set; }
    }
}
