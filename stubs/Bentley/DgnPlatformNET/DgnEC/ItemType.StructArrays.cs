// Stand-in for the host's item type properties of custom (struct) types and arrays (216_Signals' signal item type holds
// its pay items as an array of a "Struct" custom type): the EC property of such a property in the item type's class.
using Bentley.ECObjects.Schema;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public partial class ItemType
    {
        internal static IECProperty EcPropertyOf(CustomProperty property)
        {
            IECType type = property.Type == CustomProperty.TypeKind.Custom && property.CustomType != null
                ? StructClassOf(property.CustomType) : PrimitiveOf(property.Type);
            return property.IsArray ? new ECArrayProperty(property.Name, type) : new ECProperty(property.Name, type);
        }

        private static IECType PrimitiveOf(CustomProperty.TypeKind kind)
        {
            return kind == CustomProperty.TypeKind.Double ? ECObjects.ECObjects.DoubleType
                : kind == CustomProperty.TypeKind.Integer ? ECObjects.ECObjects.IntegerType : ECObjects.ECObjects.StringType;
        }

        private static ECClass StructClassOf(CustomType customType)
        {
            ECClass structClass = new ECClass(customType.Name);
            foreach (CustomProperty member in customType.Properties)
                structClass.Add(EcPropertyOf(member));
            return structClass;
        }
    }
}
