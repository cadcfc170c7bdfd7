// Stand-in for the host's lightweight dateTime property type (Bentley.ECObjects.Lightweight.LightweightDateTimeType): values read
// and written by the delegates it is made with.

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightDateTimeType : LightweightDelegateType<System.DateTime>
    {
        public LightweightDateTimeType(ValueDelegate getter, SetDelegate setter)
            : this(getter, setter, null)
        {
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightDateTimeType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : base("dateTime", getter, setter, tryGetter, value => (System.DateTime)value)
        {
        }
    }
}
