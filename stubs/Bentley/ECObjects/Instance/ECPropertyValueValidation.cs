// Stand-in for the host's EC property value check (IECPropertyValue.Validate in Bentley.ECObjects.Instance), given as an
// extension so the stand-in's value classes need no new member: a value the property's lightweight type cannot hold
// (not of its native CLR type) is refused.
using Bentley.ECObjects.Lightweight;

namespace Bentley.ECObjects.Instance
{
    public static class ECPropertyValueValidation
    {
        public static void Validate(this IECPropertyValue propertyValue, object value)
        {
            LightweightPrimitiveType type = propertyValue == null ? null : propertyValue.Type as LightweightPrimitiveType;
            if (type == null || value == null || type.NativeCLRType == null)
                return;
            if (!type.NativeCLRType.IsInstanceOfType(value))
                throw new ECObjectsException.CantConvert(value.GetType().FullName, type.NativeCLRType.FullName);
        }
    }
}
