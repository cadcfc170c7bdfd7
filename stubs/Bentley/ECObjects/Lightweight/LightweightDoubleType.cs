// Stand-in for the host's lightweight double property type (Bentley.ECObjects.Lightweight.LightweightDoubleType): values read
// and written by the delegates it is made with.

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightDoubleType : LightweightDelegateType<double>
    {
        public LightweightDoubleType(ValueDelegate getter, SetDelegate setter)
            : this(getter, setter, null)
        {
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightDoubleType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : base("double", getter, setter, tryGetter, value => System.Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture))
        {
        }
    }
}
