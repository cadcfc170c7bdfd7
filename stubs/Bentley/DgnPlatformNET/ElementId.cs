// Stand-in for the host's element id (Bentley.DgnPlatformNET.ElementId): an element's number in its file.
namespace Bentley.DgnPlatformNET
{
    public partial struct ElementId
    {
        private readonly long value;

        public ElementId(long value)
        {
            this.value = value;
        }

        /// <summary>The id of this number (the host takes it by reference).</summary>
        public ElementId(ref long value)
        {
            this.value = value;
        }

        /// <summary>An element's id (a long here) taken as an ElementId, as 193 assigns it.</summary>
        public static implicit operator ElementId(long value)
        {
            return new ElementId(value);
        }

        public static explicit operator long(ElementId id)
        {
            return id.value;
        }

        public override string ToString()
        {
            return value.ToString(System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
