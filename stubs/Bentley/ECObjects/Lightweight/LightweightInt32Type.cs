// Stand-in for the host's lightweight int property type (Bentley.ECObjects.Lightweight.LightweightInt32Type): values read
// and written by the delegates it is made with.

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightInt32Type : LightweightArrayElementDelegateType<int>
    {
        public LightweightInt32Type(ValueDelegate getter, SetDelegate setter)
            : this(getter, setter, null)
        {
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightInt32Type(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : base("int", getter, setter, tryGetter, value => System.Convert.ToInt32(value, System.Globalization.CultureInfo.InvariantCulture))
        {
        }
    }
}
