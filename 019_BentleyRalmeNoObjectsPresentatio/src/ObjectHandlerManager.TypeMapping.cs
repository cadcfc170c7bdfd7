using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// The other half of ObjectHandlerManager's publishing of presentation properties (declared by no file of the part):
    /// written here from its callers.
    /// </summary>
    public partial class ObjectHandlerManager
    {
        private const string EXTENDEDTYPE_CUSTOMATTRIBUTE = "ExtendedType";

        /// <summary>
        /// The primitive type a published (heavyweight) property takes for the source property's type: a lightweight type
        /// that knows its heavyweight form gives that form. When a target property is given, it takes over the source's
        /// type converter (its extended type), so that its values are shown as the source's are.
        /// </summary>
        internal void MapTypeConverter(IECProperty target, IECProperty source, out IECPrimitiveType primitiveType)
        {
            IECType type = source.Type;
            IECTypeToHeavyweight toHeavyweight = type as IECTypeToHeavyweight;
            if (null != toHeavyweight)
            {
                type = toHeavyweight.GetHeavyweight();
            }
            primitiveType = type as IECPrimitiveType;

            if (null != target)
            {
                IECInstance extendedType = source.GetCustomAttributes(EXTENDEDTYPE_CUSTOMATTRIBUTE);
                if (null != extendedType && null == target.GetCustomAttributes(EXTENDEDTYPE_CUSTOMATTRIBUTE))
                {
                    target.SetCustomAttribute(extendedType);
                }
            }
        }
    }
}
