// Stand-in for the host's lightweight string property type (Bentley.ECObjects.Lightweight.LightweightStringType): values read
// and written by the delegates it is made with.

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightStringType : LightweightArrayElementDelegateType<string>
    {
        public LightweightStringType(ValueDelegate getter, SetDelegate setter)
            : this(getter, setter, null)
        {
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightStringType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : base("string", getter, setter, tryGetter, value => System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture))
        {
        }
    }
}
