// Stand-in for the host's element id comparison (Bentley.DgnPlatformNET.ElementId ==, !=, Equals): two ids are equal when
// their numbers are.
namespace Bentley.DgnPlatformNET
{
    public partial struct ElementId
    {
        public static bool operator ==(ElementId a, ElementId b) => a.value == b.value;
        public static bool operator !=(ElementId a, ElementId b) => a.value != b.value;
        public override bool Equals(object obj) => obj is ElementId other && other.value == value;
        public override int GetHashCode() => value.GetHashCode();
    }
}
