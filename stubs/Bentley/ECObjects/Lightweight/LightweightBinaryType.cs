// Stand-in for the host's lightweight binary property type (Bentley.ECObjects.Lightweight.LightweightBinaryType): values read
// and written by the delegates it is made with (the getter hands the bytes out, the setter takes them by reference, as the
// civil model's binders write them).

namespace Bentley.ECObjects.Lightweight
{
    public class LightweightBinaryType : LightweightRefDelegateType<byte[]>
    {
        public LightweightBinaryType(ValueDelegate getter, SetDelegate setter)
            : this(getter, setter, null)
        {
        }

        /// <summary>A type whose value is read without throwing: a false answer reads as null.</summary>
        public LightweightBinaryType(ValueDelegate getter, SetDelegate setter, TryValueDelegate tryGetter)
            : base("binary", getter, setter, tryGetter)
        {
        }
    }
}
