/*
 * Builds lightweight properties whose values are options of an enum. It creates the property,
 * registers an extended type whose converter is ECOptionTypeConverter for that enum, and attaches
 * that type to the property. The private constructor leaves only the static method.
 */
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.UI;
using static Bentley.ECObjects.UI.ECPropertyPane;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Formatting
{
    public sealed class LightweightOptionPropertyFactory
    {
        private LightweightOptionPropertyFactory()
        {

        }

        public static LightweightProperty CreateProperty<TEnum>(string propertyName, object propertyData, Bentley.RalmeNo.Objects.LightweightOptionType ectype)
        {
            LightweightProperty lwProperty = new LightweightProperty(propertyName,ectype, propertyData);
            // Named by typeof(TEnum).ToString(), the namespace-qualified enum name.
            IECInstance extendedType = ECPropertyPane.CreateExtendedType(typeof(TEnum).ToString());
            ECPropertyPane.SetExtendedTypeTypeConverter(extendedType, typeof(ECOptionTypeConverter<TEnum>));
            ECPropertyPane.SetExtendedType(lwProperty, extendedType);
            return lwProperty;
        }
    }
}
