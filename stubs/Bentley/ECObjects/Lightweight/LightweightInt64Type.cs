// Stand-in for the host's lightweight long property type (Bentley.ECObjects.Lightweight.LightweightInt64Type): values read
// and written by the delegates it is made with.

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightInt64Type : LightweightDelegateType<long>
    {
        public LightweightInt64Type(ValueDelegate getter, SetDelegate setter)
            : this(getter, setter, null)
        {
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightInt64Type(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : base("long", getter, setter, tryGetter, value => System.Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture))
        {
        }
    }
}
