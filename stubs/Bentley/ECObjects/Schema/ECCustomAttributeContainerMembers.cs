// Stand-in for the host's IECCustomAttributeContainer.GetCustomAttributes overloads, given as extensions so the
// implementing classes need no new member: the container's custom attribute of a class (through IECProperty or
// IECClass, which hold them), and all of them.
using System.Collections.Generic;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Schema
{
    public static class ECCustomAttributeContainerMembers
    {
        public static IECInstance GetCustomAttributes(this IECCustomAttributeContainer container, string attributeClassName)
        {
            IECProperty property = container as IECProperty;
            if (property != null)
                return property.GetCustomAttributes(attributeClassName);
            IECClass ecClass = container as IECClass;
            return ecClass == null ? null : ecClass.GetCustomAttributes(attributeClassName);
        }

        public static IEnumerable<IECInstance> GetCustomAttributes(this IECCustomAttributeContainer container)
        {
            IECProperty property = container as IECProperty;
            if (property != null)
                return property.GetCustomAttributes();
            IECClass ecClass = container as IECClass;
            return ecClass == null ? new IECInstance[0] : ecClass.GetCustomAttributes();
        }
    }
}
