// Stand-in for the host's lightweight bool property type (Bentley.ECObjects.Lightweight.LightweightBooleanType): values read
// and written by the delegates it is made with.

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightBooleanType : LightweightDelegateType<bool>
    {
        public LightweightBooleanType(ValueDelegate getter, SetDelegate setter)
            : this(getter, setter, null)
        {
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightBooleanType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : base("boolean", getter, setter, tryGetter, value => value is string ? bool.Parse((string)value) : System.Convert.ToBoolean(value, System.Globalization.CultureInfo.InvariantCulture))
        {
        }
    }
}
